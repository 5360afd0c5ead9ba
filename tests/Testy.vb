Imports System.Reflection
Imports JK_Bibliotekax_4
Imports JK_XML2Evbefen

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The jobs of Form1 on a new stand-in database file (stubs/, named by the test's App.config),
''' with the export and the log in an empty folder.
''' </summary>
Public Class Testy
    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so every test gets its own empty
    ''' folder under the temp path.
    ''' </summary>
    Private ReadOnly _katalog As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))).FullName
    Private Const _Atrybut As String = "Kod atrybutu dokumentu zawierającego informację o wysyłce"
    Private Const _Run As String = "Software\Microsoft\Windows\CurrentVersion\Run"
    Private Const _CData As String = "Wysyłaj tekst w otoczeniu '<![CDATA[...]]> <Tak/Nie>"
    ''' <summary>
    ''' The data for the checks: FA/3 already has a WYSLANO row, FA/4 has TrN_Bufor 1, subject 2 of
    ''' FA/2 has no supplier or receiver codes, and Mleko has the fractional quantity 2.5.
    ''' </summary>
    Private Const _Dane As String = "
        INSERT INTO cdn.DefAtrybuty VALUES (1,'WYSLANO'),(2,'KOD_DOST'),(3,'KOD_ODB');
        INSERT INTO cdn.KntAtrybuty VALUES (1,2,1,'D-1'),(2,3,1,'O-1');
        INSERT INTO cdn.TraNag VALUES (1,'FA/1/2021','2021-03-05',0,1,1,150.5),(2,'FA/2/2021','2021-03-06',0,1,2,40),
            (3,'FA/3/2021','2021-03-07',0,1,1,10),(4,'FA/4/2021','2021-03-08',1,1,1,10);
        INSERT INTO cdn.TraElem VALUES (1,1,1,'Mleko','5900000000011',2.5,23,'10.51',2.5),(2,1,2,'Chleb','5900000000028',10,8,'10.71',4),
            (3,2,1,'Ser & <Gouda>','5900000000035',15,5,'10.51',1),(4,2,2,'Masło','5900000000042',5,5,'10.51',5);
        INSERT INTO cdn.DokAtrybuty VALUES (1,'WYSLANO',1,'2021-03-07 10:00:00',3);"

    ''' <summary>
    ''' Runs before each test; the tests share the registry and firma.db, which is why parallel
    ''' running is turned off for the whole assembly.
    ''' </summary>
    Public Sub New()
        ' Under the test host the library keeps the settings under its own product name.
        Registry.CurrentUser.DeleteSubKeyTree("Software\JK\JK_Bibliotekax_4", False)
        ' CreateSubKey also makes sure the Run key exists, which the OpenSubKey in the autostart
        ' test relies on.
        Registry.CurrentUser.CreateSubKey(_Run).DeleteValue("JK_Bibliotekax_4", False)
        ' Gives no error when the file is absent; once it is gone, opening creates a new file with
        ' empty tables.
        File.Delete("firma.db")
        ' Both the export and the log go to this test's own folder.
        Rejestr_Zapisz("Katalog na dysku", _katalog, False)
        Rejestr_Zapisz("Ścieżka do plików LOG", _katalog, False)
        ' KOD_DOST and KOD_ODB are the attribute codes with ids 2 and 3 in _Dane.
        Rejestr_Zapisz("Kod dostawcy", "KOD_DOST", False)
        Rejestr_Zapisz("Kod odbiorcy", "KOD_ODB", False)
    End Sub

    Private Function Start() As Form1
        Dim _form As New Form1
        _form.Show()
        ' The rows are inserted after Show, because the tables exist only once the form has opened
        ' the connection; a failing insert is only logged and gives -1.
        Tabela_WykonajPolecenie(_Dane, False, 0)
        Return _form
    End Function

    Private Function Pliki(ByVal _folder As String) As String()
        Return Directory.GetFiles(_folder, "*.xml").OrderBy(Function(p) p).ToArray
    End Function

    Private Function Log() As String
        ' The log lands here because the constructor set the log path setting to this folder.
        Return File.ReadAllText(Path.Combine(_katalog, "LOG.txt"))
    End Function

    <Fact>
    Public Sub Start_na_nowej_bazie_pokazuje_oczekiwanie_i_zapisuje_interwal()
        Using f As New Form1
            f.Show()
            ' True is what Ustal_Connection puts in Tag when the database opened.
            Assert.Equal(True, f.Tag)
            Assert.Equal("Oczekiwanie na eksport...", f.TSL_Status.Text)
            ' Passes only for the integer 1, so the interval has to be stored as a number, not as
            ' the text "1".
            Assert.Equal(1, Rejestr_Odczytaj("Interwal", False))
            Assert.Equal(1D, f.NumericUpDown1.Value)
        End Using
    End Sub

    <Fact>
    Public Sub Baza_ktorej_nie_mozna_otworzyc_daje_Tag_False()
        ' A text file under the database's name, so opening it fails.
        File.WriteAllText("firma.db", "to nie jest baza danych")
        ' The message box that tells the user why is closed as soon as it shows.
        Dim _zegar As New Timer With {.Interval = 200, .Enabled = True}
        ' Every 200 ms all modal forms are closed, which ends the message box that the failure
        ' shows.
        AddHandler _zegar.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(o) o.Modal).ToList.ForEach(Sub(o) o.Close())
        Using _forma As New Form
            ' Ustal_Connection uses only the form; the other three arguments play no part.
            Ustal_Connection(_forma, True, "KB;KP", True)
            _zegar.Dispose()
            Assert.Equal(False, _forma.Tag)
        End Using
    End Sub

    <Fact>
    Public Sub Eksport_zapisuje_niewyslane_faktury_i_stempluje_je()
        Using f = Start()
            f.Button_Eksportuj.PerformClick()
            Dim _pliki() As String = Pliki(_katalog)
            ' Two of the four invoices: FA/3 is already stamped and FA/4 is the one with TrN_Bufor
            ' 1.
            Assert.Equal(2, _pliki.Length)
            ' The name is the document number with / turned into _, then the date and a time
            ' written with dots.
            Assert.Matches("FA_1_2021_\d{4}-\d\d-\d\d_\d\d\.\d\d\.\d\d\.xml$", _pliki(0))
            Assert.Matches("FA_2_2021_", _pliki(1))
            ' The licence module always runs in demo mode, so the number, names, barcodes and the
            ' empty NIP carry DEMO!; with default settings the 2.5 of Mleko comes out as 3.
            Assert.Equal("<?xml version=""1.0"" encoding=""UTF-8""?>
<DOKUMENT>
<NAGLOWEK>
<NR_DOKUMENTU>DEMO! FA/1/2021</NR_DOKUMENTU>
<DATA_DOKUMENTU>2021.03.05</DATA_DOKUMENTU>
<KOD_DOSTAWCY>D-1</KOD_DOSTAWCY>
<KOD_ODBIORCY>O-1</KOD_ODBIORCY>
<ILOSC_POZYCJI>2</ILOSC_POZYCJI>
<WART_NET>150.5</WART_NET>
<NIP_DOSTAWCY>DEMO! </NIP_DOSTAWCY>
</NAGLOWEK>
<POZYCJE>
<POZYCJA>
<OPERACJA>I</OPERACJA>
<LP>1</LP>
<NAZWA>DEMO! Mleko</NAZWA>
<KOD_KRESKOWY>DEMO! 5900000000011</KOD_KRESKOWY>
<CENA_NET>2.5</CENA_NET>
<PROC_RABAT>0</PROC_RABAT>
<PROC_VAT>23</PROC_VAT>
<PKWiU>10.51</PKWiU>
<ILOSC>3</ILOSC>
</POZYCJA>
<POZYCJA>
<OPERACJA>I</OPERACJA>
<LP>2</LP>
<NAZWA>DEMO! Chleb</NAZWA>
<KOD_KRESKOWY>DEMO! 5900000000028</KOD_KRESKOWY>
<CENA_NET>10</CENA_NET>
<PROC_RABAT>0</PROC_RABAT>
<PROC_VAT>8</PROC_VAT>
<PKWiU>10.71</PKWiU>
<ILOSC>4</ILOSC>
</POZYCJA>
</POZYCJE>
</DOKUMENT>
".Replace(vbLf, vbCr), File.ReadAllText(_pliki(0)))
            Dim _drugi As String = File.ReadAllText(_pliki(1))
            ' Subject 2 has no KntAtrybuty rows, so both codes are expected as 0.
            Assert.Contains("<KOD_DOSTAWCY>0</KOD_DOSTAWCY>" & vbCr & "<KOD_ODBIORCY>0</KOD_ODBIORCY>", _drugi)
            Assert.Contains("<NAZWA>DEMO! Masło</NAZWA>", _drugi)
            ' An XML reader decodes the file by its header and reads the names back unchanged.
            Assert.Equal({"DEMO! Ser & <Gouda>", "DEMO! Masło"}, System.Xml.Linq.XDocument.Load(_pliki(1)).Descendants("NAZWA").Select(Function(n) n.Value))
            Dim _stemple As DataTable = Tabela_Select("DAt_TrNId, DAt_DeAId", "cdn.DokAtrybuty", "DAt_Kod = 'WYSLANO'", "DAt_TrNId", False, 0)
            ' The stamp for FA/3 was already in _Dane; FA/1 and FA/2 get theirs from this export.
            Assert.Equal({1L, 2L, 3L}, _stemple.Rows.Cast(Of DataRow).Select(Function(r) CLng(r(0))))
            ' A second run finds nothing left, so no file is added and the log says there was no
            ' data.
            f.Eksport()
            Assert.Equal(2, Pliki(_katalog).Length)
            Assert.Contains("Brak danych do eksportu.", Log())
        End Using
    End Sub

    <Fact>
    Public Sub Eksport_bez_atrybutu_lub_z_blednym_filtrem_nie_zapisuje_nic()
        ' BRAK is not among the DefAtrybuty codes.
        Rejestr_Zapisz(_Atrybut, "BRAK", False)
        Using f = Start()
            f.Eksport()
            Assert.Contains("Błąd! Brak atrybutu dokumentu: BRAK", Log())
            Rejestr_Zapisz(_Atrybut, "WYSLANO", False)
            ' A filter that is not valid SQL, so the select fails and Zapisz_Blad logs Błąd SQL.
            Rejestr_Zapisz("Filtr SQL dokumentów", "trn_bufor = = 0", False)
            f.Eksport()
            Assert.Contains("Błąd SQL", Log())
            Assert.Contains("Brak danych do eksportu.", Log())
            Assert.Empty(Pliki(_katalog))
            Assert.Equal("Oczekiwanie na eksport...", f.TSL_Status.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Eksport_z_CDATA_i_ilosciami_ulamkowymi()
        ' With integer quantities off and CDATA on, texts are wrapped and Mleko keeps 2.5.
        Rejestr_Zapisz("Wysyłaj ilość jako liczbęcałkowitą <Tak/Nie>", "Nie", False)
        Rejestr_Zapisz(_CData, "Tak", False)
        Using f = Start()
            f.Eksport()
            Dim _tekst As String = File.ReadAllText(Pliki(_katalog)(0))
            Assert.Contains("<NR_DOKUMENTU><![CDATA[DEMO! FA/1/2021]]></NR_DOKUMENTU>", _tekst)
            Assert.Contains("<KOD_DOSTAWCY><![CDATA[D-1]]></KOD_DOSTAWCY>", _tekst)
            Assert.Contains("<ILOSC>2.5</ILOSC>", _tekst)
        End Using
    End Sub

    <Fact>
    Public Sub Automat_eksportuje_gdy_odliczanie_dojdzie_do_zera_i_pamieta_ustawienia()
        ' OnTick is protected, so it is called by reflection to raise Tick without waiting for the
        ' interval.
        Dim _tik As MethodInfo = GetType(Timer).GetMethod("OnTick", BindingFlags.NonPublic Or BindingFlags.Instance)
        Using f = Start()
            f.CheckBox_Automat.Checked = True
            f.NumericUpDown1.Value = 2
            _tik.Invoke(f.Timer1, {EventArgs.Empty})
            _tik.Invoke(f.Timer1, {EventArgs.Empty})
            ' With the value 2, two ticks leave the folder empty and the third exports.
            Assert.Empty(Pliki(_katalog))
            _tik.Invoke(f.Timer1, {EventArgs.Empty})
            Assert.Equal(2, Pliki(_katalog).Length)
        End Using
        ' A new form reads the automatic mode and the value 2 back, so both settings were stored.
        Using f As New Form1
            f.Show()
            Assert.True(f.CheckBox_Automat.Checked)
            Assert.Equal(2D, f.NumericUpDown1.Value)
        End Using
    End Sub

    <Fact>
    Public Sub Opcje_zapisane_w_oknie_czyta_eksport()
        Dim _nowy As String = Directory.CreateDirectory(Path.Combine(_katalog, "nowy")).FullName
        Using f = Start()
            ' Builds the panel; each field's Name is its parameter's name, so the fields can be
            ' found by that name.
            f.TSMI_Parametry.PerformClick()
            Dim _pola As Control.ControlCollection = f._Form_Opcje.Controls
            Assert.Equal("WYSLANO", _pola(_Atrybut).Text)
            Assert.Equal("Nie", _pola(_CData).Text)
            _pola("Katalog na dysku").Text = _nowy
            _pola(_CData).Text = "Tak"
            ' Zapisz writes every field to the registry; the export then takes the new folder and
            ' the CDATA setting from there.
            _pola.OfType(Of Button).First(Function(b) b.Text = "Zapisz").PerformClick()
            f.Eksport()
            Assert.Empty(Pliki(_katalog))
            Assert.Contains("<![CDATA[DEMO! FA/1/2021]]>", File.ReadAllText(Pliki(_nowy)(0)))
        End Using
    End Sub

    <Fact>
    Public Sub AutoStart_dodaje_i_usuwa_program_z_Run()
        Dim _w_run = Function() As IEnumerable(Of String)
                         ' The Run key exists because the constructor created it, so OpenSubKey
                         ' does not return Nothing here.
                         Dim _klucz As RegistryKey = Registry.CurrentUser.OpenSubKey(_Run)
                         ' Collects the data of every Run value, so the check finds the path under
                         ' any value name.
                         Return _klucz.GetValueNames.Select(Function(n) CStr(_klucz.GetValue(n)))
                     End Function
        Using f As New Form1
            f.Show()
            f.TSMI_AutoStart.PerformClick()
            Assert.True(f.TSMI_AutoStart.Checked)
            Assert.Contains(Application.ExecutablePath, _w_run())
        End Using
        ' A new form shows the item still checked, so the value stayed in Run.
        Using f As New Form1
            f.Show()
            Assert.True(f.TSMI_AutoStart.Checked)
            f.TSMI_AutoStart.PerformClick()
            Assert.False(f.TSMI_AutoStart.Checked)
            Assert.DoesNotContain(Application.ExecutablePath, _w_run())
        End Using
    End Sub

    <Fact>
    Public Sub Zminimalizowane_okno_znika_z_paska_a_dwuklik_w_zasobniku_je_przywraca()
        ' Xvfb has no window manager to minimize a shown window, so the form stays unshown and gets
        ' the SizeChanged that a minimize and a restore raise.
        Dim _rozmiar As MethodInfo = GetType(Form).GetMethod("OnSizeChanged", BindingFlags.NonPublic Or BindingFlags.Instance)
        Using f As New Form1
            f.WindowState = FormWindowState.Minimized
            _rozmiar.Invoke(f, {EventArgs.Empty})
            Assert.False(f.ShowInTaskbar)
            ' The private handler is called with a left double click, as the tray icon's event
            ' would pass it.
            GetType(Form1).GetMethod("NotifyIcon1_MouseDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {f.NotifyIcon1, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)})
            ' The restore from the handler is followed by the SizeChanged that a real restore
            ' raises, after which the form is expected back in the taskbar.
            _rozmiar.Invoke(f, {EventArgs.Empty})
            Assert.Equal(FormWindowState.Normal, f.WindowState)
            Assert.True(f.ShowInTaskbar)
        End Using
    End Sub
End Class
