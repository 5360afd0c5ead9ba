' Exports commercial documents from the database as XML files on disk, either on demand or on a
' countdown, and marks each exported document with a timestamp attribute so later runs skip it.
' The constructor registers named parameters that Form1_Load and Eksport read back through
' Rejestr_Odczytaj. Form1_Load restores the interval and the automatic mode. Timer1_Tick counts
' down and calls Eksport, which selects the unmarked documents, gets each one's XML from
' Przygotuj_Plik_XML2Evbefen, writes the file and records the attribute. The form-level CDATA
' markers and the integer-quantity flag are shared state read by the XML builder and Tekst_XML.
Imports JK_Bibliotekax_4.JK_Module1
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.Module_JK_Licencja
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.Module_JK_XLS
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.Module_LOG
Public Class Form1
    Inherits Form_Pusta
    ''' <summary>
    ''' Ticks left before the next automatic export; it is reset from NumericUpDown1 on load, on an
    ''' interval change and after each automatic export, and it drops by one on every Timer1 tick.
    ''' </summary>
    Public __czas As Long
    ''' <summary>
    ''' Stays True until Form1_Load finishes, so events raised while stored values are restored
    ''' neither write them back nor let the timer export.
    ''' </summary>
    Public _load As Boolean = True
    ''' <summary>
    ''' Set only in Form1_Load, so a change to this parameter takes effect only after the form is
    ''' loaded again.
    ''' </summary>
    Public _Ilosci_Calkowite As Boolean = False
    Public _czy_CData As Boolean = False
    ''' <summary>
    ''' Wrapped around text values by the XML builder. Eksport resets both on every run, to empty
    ''' strings when CDATA is off, so the builder can always concatenate them.
    ''' </summary>
    Public _czy_CDataP As String = "<![CDATA["
    Public _czy_CDataK As String = "]]>"
    '------------------------------------------------------------------
    Public Sub New()
        InitializeComponent()
        ' The parameter names registered here are the exact keys later read by Rejestr_Odczytaj,
        ' so renaming one needs the same change in Form1_Load or Eksport.
        MyApp_Par_Dodatkowe.AddNew("Katalog na dysku", "c:\JK_XML2Evbefen")
        MyApp_Par_Dodatkowe.AddNew("Kod atrybutu dokumentu zawierającego informację o wysyłce", "WYSLANO")
        MyApp_Par_Dodatkowe.AddNew("Kod dostawcy", "12345")
        MyApp_Par_Dodatkowe.AddNew("Kod odbiorcy", "12345")
        ' Eksport inserts this filter word for word, in parentheses, into the WHERE clause of the
        ' document query, so it must be a valid condition on cdn.tranag columns.
        MyApp_Par_Dodatkowe.AddNew("Filtr SQL dokumentów", "trn_datadok>='2021-03-01' and trn_numerpelny like 'FA/%' and trn_bufor=0 and TrN_PodmiotTyp = 1 and TrN_PodID in (1,2,3,45,99) ")
        MyApp_Par_Dodatkowe.AddNew("Wysyłaj ilość jako liczbęcałkowitą <Tak/Nie>", "Tak", "", JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, New String() {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Wysyłaj tekst w otoczeniu '<![CDATA[...]]> <Tak/Nie>", "Nie", "", JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, New String() {"Tak", "Nie"})
        TSMI_AutoStart.Visible = True
        Module_JK_Tabele._Wspolpraca_Z_Optima = True
        Module_JK_Tabele._Sprawdzac_Wersje = False
        Ustal_Connection(Me, True, "KB;KP", True)
        ' If the form's Tag is False after the connection setup, the whole application ends here,
        ' before the form is shown.
        If Me.Tag = False Then End
    End Sub
    '------------------------------------------------------------------
    Private Sub NumericUpDown1_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDown1.ValueChanged
        ' Form1_Load assigns the stored value, which raises this event; the guard keeps that from
        ' saving it back.
        If _load Then Exit Sub
        ' A new interval restarts the countdown at once instead of waiting for the current one to
        ' run out.
        __czas = NumericUpDown1.Value
        Rejestr_Zapisz("Interwal", NumericUpDown1.Value, False)
        Label_kolejne.Text = "Kojejny eksport za " & __czas & " min."
        Label_kolejne.Visible = True
    End Sub
    '------------------------------------------------------------------
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        SS_Dolny.Visible = True
        SS_Gorny.Visible = True
        _Czy_Wersja_Demo = _Czy_Wersja_Demo
        TSL_Status.Visible = True
        TSL_Status.Text = "Oczekiwanie na eksport..."

        Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345, True, ""), True, ""), False)

        ' On the first run a default interval of 1 is stored so that the next line has a value to
        ' read.
        If Not Rejestr_Czy_jest("Interwal", False) Then
            Rejestr_Zapisz("Interwal", 1, False)
        End If
        NumericUpDown1.Value = CDec(Rejestr_Odczytaj("Interwal", False))
        __czas = NumericUpDown1.Value
        Label_kolejne.Text = "Kojejny eksport za " & __czas & " min."
        ' Setting Checked raises CheckBox_Automat_CheckedChanged, which enables the timer but does
        ' not save, because _load is still True.
        CheckBox_Automat.Checked = IIf(Rejestr_Odczytaj("Automat", False) = 1, True, False)
        ' The comparison ignores case and surrounding spaces, so " tak " also counts as yes.
        _Ilosci_Calkowite = (Rejestr_Odczytaj("Wysyłaj ilość jako liczbęcałkowitą <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK")
        _load = False
    End Sub
    '-------------------------------------------------------------------
    Private Sub Button_Eksportuj_Click(sender As Object, e As EventArgs) Handles Button_Eksportuj.Click
        Eksport()
    End Sub
    '-------------------------------------------------------------------
    Public Sub Eksport()
        Refresh()
        TS_ProgressBar.Visible = True
        TSL_Status.Text = "Eksportuję ..."
        TSL_Status.Visible = True
        ' The timer is stopped so that a tick cannot start a second export while DoEvents runs
        ' during this one; the Finally block decides whether it restarts.
        Timer1.Enabled = False
        Label_kolejne.Visible = False
        Application.DoEvents()
        Try
            Dim _dir As String
            ' The result is put directly in front of every file name below.
            _dir = JK_LastChar(Rejestr_Odczytaj("Katalog na dysku", False).ToString.Trim, "\")
            LOG_Zapisz_do_LOGu(Format(Now, "yyyy-MM-dd HH:mm:ss") & " ; Generowanie pliku(ów) XML...", "", "Ścieżka do plików LOG")
            ' Read on every export, unlike the integer-quantity flag, so a change applies from the
            ' next run.
            _czy_CData = (Rejestr_Odczytaj("Wysyłaj tekst w otoczeniu '<![CDATA[...]]> <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK")
            If Not _czy_CData Then
                _czy_CDataP = ""
                _czy_CDataK = ""
            Else
                _czy_CDataP = "<![CDATA["
                _czy_CDataK = "]]>"
            End If
            Dim _KodDostawcy As String = Rejestr_Odczytaj("Kod dostawcy", False).ToString.Trim
            Dim _KodOdbiorcy As String = Rejestr_Odczytaj("Kod odbiorcy", False).ToString.Trim
            Dim _TypOperacji As String = "I" ' D = Kasowanie; I = zmiana/dodanie
            Dim _KodAtrybutu As String = Rejestr_Odczytaj("Kod atrybutu dokumentu zawierającego informację o wysyłce", False).ToString.Trim
            ' The attribute definition is found by its code; its id drives both the selection of
            ' unexported documents and the marker insert.
            Dim Tabela_AtrID As DataTable = Tabela_Select("DeA_DeAId", "cdn.DefAtrybuty", "DeA_Kod = '" & _KodAtrybutu.Replace("'", "''") & "'", "", False, 0)
            Dim _AtrID As Integer
            Dim _Filtr As String
            Dim Tabela_TrnId As DataTable
            If Tabela_AtrID.Rows.Count > 0 Then
                _AtrID = Tabela_AtrID.Rows(0).Item("DeA_DeAId")
                _Filtr = Rejestr_Odczytaj("Filtr SQL dokumentów", False).ToString.Trim
                ' Picks documents that match the user filter and have no attribute row of this
                ' definition. Each exported document gets such a row below, so it drops out of
                ' later runs. For example, the filter trn_bufor=0 becomes ( trn_bufor=0 ) and (
                ' NOT EXISTS ... ).
                Tabela_TrnId = Tabela_Select("*", "cdn.tranag", "( " & _Filtr & " ) and " & "( (NOT EXISTS (SELECT DAt_DAtId FROM CDN.DokAtrybuty AS DokAtrybuty_1 WHERE (DAt_DeAId = " & _AtrID & ") AND (DAt_TrNId = trn_TrNId))) )", "", False, 0)
                If Tabela_TrnId.Rows.Count > 0 Then
                    For Each row As DataRow In Tabela_TrnId.Rows
                        TSL_Status.Text = "Eksportuję " & row("Trn_NumerPelny")
                        Dim Plik_XML As String = Przygotuj_Plik_XML2Evbefen(row("Trn_TrnID"), _KodDostawcy, _KodOdbiorcy, _TypOperacji)
                        ' The builder returns this text instead of XML when the header row is
                        ' missing. Such a document gets no file and no attribute, so the next run
                        ' selects it again.
                        If Not Plik_XML.Trim.StartsWith("Brak dokumentu TrnID = ") Then
                            ' UTF-8 without a byte order mark, matching the encoding declared in
                            ' the XML header.
                            Dim _file_utf As New System.Text.UTF8Encoding(False)
                            ' The document number has its slashes replaced and a timestamp
                            ' appended, so FA/7 becomes FA_7_ plus yyyy-MM-dd_HH.mm.ss and .xml.
                            ' With append off, two exports of one number in the same second
                            ' overwrite each other.
                            Using _plik As New System.IO.StreamWriter(_dir & row("Trn_NumerPelny").ToString.Replace("/", "_") & "_" & Format(Now, "yyyy-MM-dd_HH.mm.ss") & ".xml", False, _file_utf)
                                _plik.Write(Plik_XML)
                                _plik.Flush()
                            End Using
                            ' The document is marked only after its file has been written. If the
                            ' update call does not return 1, a new attribute row carrying the same
                            ' timestamp text is inserted instead.
                            If Not Tabela_WykonajPolecenie("update cdn.dokatrybuty set DAt_WartoscTxt = '" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "' where DAt_TrNId = " & row("trn_trnid") & " and DAt_Kod = '" & _KodAtrybutu.Replace("'", "''") & "' ", False, 0) = 1 Then
                                Tabela_WykonajPolecenie("INSERT INTO CDN.DokAtrybuty (DAt_Kod, DAt_DeAId, DAt_WartoscTxt, DAt_TrNId) VALUES ('" & _KodAtrybutu.Replace("'", "''") & "'," & _AtrID & ",'" & Format(Now, "yyyy-MM-dd HH:mm:ss") & "'," & row("trn_trnid") & ")", False, 0)
                            End If
                        End If
                    Next
                    ' Also reached when every row was skipped by the sentinel check above.
                    NotifyIcon1.ShowBalloonTip(1500, Text, "Zakończono eksport danych.", ToolTipIcon.Info)
                    LOG_Zapisz_do_LOGu(Format(Now, "yyyy-MM-dd HH:mm:ss") & " ; Zakończono eksport danych.", "", "Ścieżka do plików LOG")
                Else
                    NotifyIcon1.ShowBalloonTip(1500, Text, "Zakończono eksport danych." & vbCrLf & vbCrLf & "Brak danych do eksportu.", ToolTipIcon.Info)
                    LOG_Zapisz_do_LOGu(Format(Now, "yyyy-MM-dd HH:mm:ss") & " ; Zakończono eksport danych." & "Brak danych do eksportu.", "", "Ścieżka do plików LOG")

                End If
            Else
                ' Without the attribute definition, nothing is exported or marked.
                NotifyIcon1.ShowBalloonTip(1500, Text, "Błąd! Brak atrybutu dokumentu: " & _KodAtrybutu, ToolTipIcon.Error)
                LOG_Zapisz_do_LOGu(Format(Now, "yyyy-MM-dd HH:mm:ss") & " ; Błąd! Brak atrybutu dokumentu: " & _KodAtrybutu, "", "Ścieżka do plików LOG")
            End If
        Finally
            ' Also after a pass that throws, the timer restarts only in automatic mode, and the
            ' countdown is reset to the full interval.
            Timer1.Enabled = CheckBox_Automat.Checked
            If CheckBox_Automat.Checked Then
                __czas = NumericUpDown1.Value
                Label_kolejne.Text = "Kojejny eksport za " & __czas & " min."
                Label_kolejne.Visible = True
            End If
            TS_ProgressBar.Visible = False
            TSL_Status.Visible = True
            TSL_Status.Text = "Oczekiwanie na eksport..."
        End Try
    End Sub
    '-------------------------------------------------------------------
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If _load Then Exit Sub
        ' With an interval of 3, an automatic export resets the count to 3, so exports then fire
        ' every third tick. The first export after loading waits four ticks, because the count
        ' starts at 3 and reaches 0 only on the fourth tick.
        If __czas = 0 Then
            Eksport()
        End If
        Label_kolejne.Text = "Kojejny eksport za " & __czas & " min."
        __czas -= 1
        Label_kolejne.Refresh()
    End Sub

    '-------------------------------------------------------------------
    Private Sub CheckBox_Automat_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Automat.CheckedChanged
        ' The group box and the timer are switched even while loading, so the restored state takes
        ' effect; only the save is skipped then.
        GroupBox1.Enabled = CheckBox_Automat.Checked
        Timer1.Enabled = CheckBox_Automat.Checked
        If _load Then Exit Sub
        Rejestr_Zapisz("Automat", IIf(CheckBox_Automat.Checked, 1, 0), False)
    End Sub
    '-------------------------------------------------------------------
    Private Sub Form1_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' Minimizing hides the taskbar button, leaving the tray icon as the way back;
        ' double-clicking it restores the window.
        If Me.WindowState = FormWindowState.Minimized Then
            Me.ShowInTaskbar = False
        Else
            Me.ShowInTaskbar = True
        End If
    End Sub
    '-------------------------------------------------------------------
    Private Sub NotifyIcon1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        Me.WindowState = FormWindowState.Normal
    End Sub
    '-------------------------------------------------------------------
    Private Sub GroupBox1_Enter(sender As Object, e As EventArgs) Handles GroupBox1.Enter

    End Sub
    '-------------------------------------------------------------------
    Private Function Przygotuj_Plik_XML2Evbefen(ByVal _TrnID As Integer, ByVal _KodDostawcy As String, ByVal _KodOdbiorcy As String, ByVal _TypOperacji As String) As String
        Dim Parametry_TranAG As DataTable
        ' The header row is read again by id. If it is gone, the function returns the sentinel
        ' text that Eksport checks for.
        Parametry_TranAG = Tabela_Select("*", "cdn.tranag", "trn_trnid = " & _TrnID, "", False, 0)
        Dim Parametry_traElem As DataTable
        If Parametry_TranAG.Rows.Count > 0 Then
            Parametry_traElem = Tabela_Select("*", "cdn.traelem", " Tre_TrnID = " & _TrnID, "", False, 0)
            Dim Paczka As String = ""
            'Naglowek XML 
            Paczka &= "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & "?>" & Chr(13)
            ' Lines are separated by carriage returns only (Chr(13)), not CR LF.
            Paczka &= "<DOKUMENT>" & Chr(13)
            Paczka &= "<NAGLOWEK>" & Chr(13)
            '-Naglowek-
            Paczka &= "<NR_DOKUMENTU>" & _czy_CDataP & "" & IIf(Module_JK_Licencja._Czy_Wersja_Demo, "DEMO! ", "") & Tekst_XML(Parametry_TranAG.Rows(0).Item("Trn_NumerPelny")) & "" & _czy_CDataK & "</NR_DOKUMENTU>" & Chr(13)
            Paczka &= "<DATA_DOKUMENTU>" & Format(Parametry_TranAG.Rows(0).Item("Trn_DataDok"), "yyyy.MM.dd") & "</DATA_DOKUMENTU>" & Chr(13)
            Dim Tabela_KnA_KodDostawcy As DataTable
            ' The supplier code is the text of the contractor attribute whose definition code
            ' matches the configured supplier code, for the document's contractor. top(1) takes
            ' one row if several exist, and a missing attribute gives 0.
            Tabela_KnA_KodDostawcy = Tabela_Select("top(1) KnA_WartoscTxt",
                                                   "CDN.KntAtrybuty INNER JOIN CDN.DefAtrybuty ON CDN.KntAtrybuty.KnA_DeAId = CDN.DefAtrybuty.DeA_DeAId",
                                                   "(CDN.DefAtrybuty.DeA_Kod = '" & _KodDostawcy.Replace("'", "''") & "') AND (CDN.KntAtrybuty.KnA_PodmiotId = " & Parametry_TranAG.Rows(0).Item("Trn_PodID") & ")", "", False, 0)
            If Tabela_KnA_KodDostawcy.Rows.Count > 0 Then
                Paczka &= "<KOD_DOSTAWCY>" & _czy_CDataP & "" & Tekst_XML(Tabela_KnA_KodDostawcy.Rows(0).Item("KnA_WartoscTxt")) & "" & _czy_CDataK & "</KOD_DOSTAWCY>" & Chr(13)
            Else
                Paczka &= "<KOD_DOSTAWCY>" & _czy_CDataP & "0" & _czy_CDataK & "</KOD_DOSTAWCY>" & Chr(13)
            End If
            Dim Tabela_KnA_KodOdbiorcy As DataTable
            ' The customer code uses the same lookup with its own attribute code and the same
            ' fallback of 0.
            Tabela_KnA_KodOdbiorcy = Tabela_Select("top(1) KnA_WartoscTxt",
                                                   "CDN.KntAtrybuty INNER JOIN CDN.DefAtrybuty ON CDN.KntAtrybuty.KnA_DeAId = CDN.DefAtrybuty.DeA_DeAId",
                                                   "(CDN.DefAtrybuty.DeA_Kod = '" & _KodOdbiorcy.Replace("'", "''") & "') AND (CDN.KntAtrybuty.KnA_PodmiotId = " & Parametry_TranAG.Rows(0).Item("Trn_PodID") & ")", "", False, 0)
            If Tabela_KnA_KodOdbiorcy.Rows.Count > 0 Then
                Paczka &= "<KOD_ODBIORCY>" & _czy_CDataP & "" & Tekst_XML(Tabela_KnA_KodOdbiorcy.Rows(0).Item("KnA_WartoscTxt")) & "" & _czy_CDataK & "</KOD_ODBIORCY>" & Chr(13)
            Else
                Paczka &= "<KOD_ODBIORCY>" & _czy_CDataP & "0" & _czy_CDataK & "</KOD_ODBIORCY>" & Chr(13)
            End If
            ' The count comes from the element rows read above, so it matches the number of
            ' POZYCJA blocks written below.
            Paczka &= "<ILOSC_POZYCJI>" & Parametry_traElem.Rows.Count & "</ILOSC_POZYCJI>" & Chr(13)
            ' ToString follows the current culture, so a decimal comma is replaced by a dot; for
            ' example, 1234,50 becomes 1234.50.
            Paczka &= "<WART_NET>" & Parametry_TranAG.Rows(0).Item("TrN_RazemNettoWal").ToString.Replace(",", ".") & "</WART_NET>" & Chr(13)
            ' The NIP comes from the license module, not from the document.
            Paczka &= "<NIP_DOSTAWCY>" & _czy_CDataP & "" & IIf(Module_JK_Licencja._Czy_Wersja_Demo, "DEMO! ", "") & Module_JK_Licencja._Licencja_NIP & "" & _czy_CDataK & "</NIP_DOSTAWCY>" & Chr(13)
            Paczka &= "</NAGLOWEK>" & Chr(13)
            '-----
            'elementy
            Paczka &= "<POZYCJE>" & Chr(13)
            For Each pozycja As DataRow In Parametry_traElem.Rows
                Paczka &= "<POZYCJA>" & Chr(13)
                Paczka &= "<OPERACJA>" & _TypOperacji & "</OPERACJA>" & Chr(13)
                Paczka &= "<LP>" & pozycja("tre_LP") & "</LP>" & Chr(13)
                ' In demo mode, the DEMO! prefix goes in front of the escaped name, inside the
                ' CDATA markers when those are on.
                Paczka &= "<NAZWA>" & _czy_CDataP & "" & IIf(Module_JK_Licencja._Czy_Wersja_Demo, "DEMO! ", "") & Tekst_XML(pozycja("tre_twrnazwa")) & "" & _czy_CDataK & "</NAZWA>" & Chr(13)
                Paczka &= "<KOD_KRESKOWY>" & _czy_CDataP & "" & IIf(Module_JK_Licencja._Czy_Wersja_Demo, "DEMO! ", "") & Tekst_XML(pozycja("tre_twrean")) & "" & _czy_CDataK & "</KOD_KRESKOWY>" & Chr(13)
                Paczka &= "<CENA_NET>" & pozycja("TrE_CenaW").ToString.Replace(",", ".") & "</CENA_NET>" & Chr(13)
                ' The discount percentage is always written as 0.
                Paczka &= "<PROC_RABAT>0</PROC_RABAT>" & Chr(13)
                Paczka &= "<PROC_VAT>" & pozycja("TrE_Stawka").ToString.Replace(",", ".") & "</PROC_VAT>" & Chr(13)
                Paczka &= "<PKWiU>" & _czy_CDataP & "" & Tekst_XML(pozycja("TrE_TwrSWW")) & "" & _czy_CDataK & "</PKWiU>" & Chr(13)
                ' With integer quantities, the format pattern rounds to whole units, so 3.0000
                ' becomes 3. Otherwise the value is converted to text as it is, without the
                ' comma-to-dot replacement used for prices.
                Paczka &= "<ILOSC>" & IIf(_Ilosci_Calkowite, Format(pozycja("TrE_IloscJM"), "########0"), pozycja("TrE_IloscJM")) & "</ILOSC>" & Chr(13)
                Paczka &= "</POZYCJA>" & Chr(13)
            Next

            Paczka &= "</POZYCJE>" & Chr(13)
            '----
            Paczka &= "</DOKUMENT>" & Chr(13)
            ' The whole document is built as one string, which Eksport writes in a single call.
            Return Paczka
        Else
            Return "Brak dokumentu TrnID = " & _TrnID
        End If
    End Function
    '-------------------------------------------------------------------
    Private Function Tekst_XML(ByVal _Tekst As Object) As String
        ' Database text goes as it is inside CDATA; without it, &, < and > become entities.
        Return IIf(_czy_CData, _Tekst & "", (_Tekst & "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;"))
    End Function
    '-------------------------------------------------------------------

End Class
