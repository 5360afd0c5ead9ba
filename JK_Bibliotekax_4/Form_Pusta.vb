''' <summary>
''' Base window of the programs: a top strip with the options menu, a bottom status strip (both
''' hidden until the program shows them) and the options panel, which lists the parameters
''' registered with MyApp_Par_Dodatkowe.AddNew.
''' </summary>
Public Class Form_Pusta
    Inherits Form
    ''' <summary>
    ''' Hidden until the program shows it; it holds only the Opcje drop-down, the way into the
    ''' parameters panel and the autostart item.
    ''' </summary>
    Public WithEvents SS_Gorny As New StatusStrip With {.Dock = DockStyle.Top, .SizingGrip = False, .Visible = False}
    Public WithEvents SS_Dolny As New StatusStrip With {.Visible = False}
    Public WithEvents TSL_Status As New ToolStripStatusLabel
    Public WithEvents TS_ProgressBar As New ToolStripProgressBar With {.Visible = False, .Style = ProgressBarStyle.Marquee}
    Public WithEvents TSDDB_Opcje As New ToolStripDropDownButton("Opcje")
    Public WithEvents TSMI_Parametry As New ToolStripMenuItem("Parametry...")
    Public WithEvents TSMI_AutoStart As New ToolStripMenuItem("Uruchamiaj razem z systemem") With {.Visible = False}
    ''' <summary>
    ''' Each parameter takes 40 px, so with two parameters the buttons start at y 82, below the 80
    ''' px height, and AutoScroll lets the panel scroll to them.
    ''' </summary>
    Public WithEvents _Form_Opcje As New Panel With {.Size = New Size(330, 80), .AutoScroll = True, .BorderStyle = BorderStyle.FixedSingle, .Visible = False}
    Private Const _Klucz_AutoStart As String = "Software\Microsoft\Windows\CurrentVersion\Run"
    '------------------------------------------------------------------
    Public Sub New()
        TSDDB_Opcje.DropDownItems.AddRange({TSMI_Parametry, TSMI_AutoStart})
        SS_Gorny.Items.Add(TSDDB_Opcje)
        SS_Dolny.Items.AddRange({TSL_Status, TS_ProgressBar})
        Controls.AddRange({_Form_Opcje, SS_Gorny, SS_Dolny})
    End Sub
    '------------------------------------------------------------------
    Private Sub Form_Pusta_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Pokaz_AutoStart()
    End Sub
    '------------------------------------------------------------------
    Private Sub Pokaz_AutoStart()
        ' CreateSubKey opens the Run key and creates it when it is absent, so GetValue never meets
        ' a missing key.
        Using _klucz As RegistryKey = Registry.CurrentUser.CreateSubKey(_Klucz_AutoStart)
            ' Any value under the product name counts, whatever path it holds.
            TSMI_AutoStart.Checked = _klucz.GetValue(Application.ProductName) IsNot Nothing
        End Using
    End Sub
    '------------------------------------------------------------------
    Private Sub TSMI_AutoStart_Click(sender As Object, e As EventArgs) Handles TSMI_AutoStart.Click
        ' The program starts with the system while the Run key holds its executable path.
        Using _klucz As RegistryKey = Registry.CurrentUser.CreateSubKey(_Klucz_AutoStart)
            ' Checked still holds the state from before the click, since the item does not toggle
            ' itself; the click turns that state over.
            If TSMI_AutoStart.Checked Then
                ' False means no exception when the value is already gone.
                _klucz.DeleteValue(Application.ProductName, False)
            Else
                _klucz.SetValue(Application.ProductName, Application.ExecutablePath)
            End If
        End Using
        ' The check mark is read from the registry again rather than flipped, so it shows what was
        ' really written.
        Pokaz_AutoStart()
    End Sub
    '------------------------------------------------------------------
    Private Sub TSMI_Parametry_Click(sender As Object, e As EventArgs) Handles TSMI_Parametry.Click
        ' A label and a text box for each parameter, or a drop-down with its item list, filled from
        ' the registry.
        _Form_Opcje.Controls.Clear()
        ' The label goes at _y and the field at _y+15, and the next parameter is 40 px lower;
        ' three parameters sit at 2, 42 and 82, and the buttons at 122.
        Dim _y As Integer = 2
        For Each _parametr As JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy In MyApp_Par_Dodatkowe.Lista
            _Form_Opcje.Controls.Add(New Label With {.Text = _parametr.Nazwa, .Location = New Point(2, _y), .AutoSize = True})
            Dim _pole As Control = New TextBox
            If _parametr.Typ = JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox Then
                Dim _lista As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
                _lista.Items.AddRange(_parametr.Elementy)
                _pole = _lista
            End If
            ' The parameter name becomes the control name, which Zapisz_Opcje later uses as the
            ' registry value name.
            _pole.Name = _parametr.Nazwa
            _pole.SetBounds(2, _y + 15, 300, 20)
            _Form_Opcje.Controls.Add(_pole)
            ' Appending an empty string turns an absent value (Nothing) into empty text.
            _pole.Text = Rejestr_Odczytaj(_parametr.Nazwa, False) & ""
            _y += 40
        Next
        Dim _zapisz As New Button With {.Text = "Zapisz", .Location = New Point(2, _y)}
        Dim _zamknij As New Button With {.Text = "Zamknij", .Location = New Point(80, _y)}
        AddHandler _zapisz.Click, AddressOf Zapisz_Opcje
        ' Closing only hides the panel and saves nothing; the next opening clears it and rebuilds
        ' every field from the registry.
        AddHandler _zamknij.Click, Sub() _Form_Opcje.Visible = False
        _Form_Opcje.Controls.AddRange({_zapisz, _zamknij})
        _Form_Opcje.Visible = True
        ' Controls that a derived form adds after this constructor lie in front of the panel, so
        ' it is raised above them here.
        _Form_Opcje.BringToFront()
    End Sub
    '------------------------------------------------------------------
    Private Sub Zapisz_Opcje(sender As Object, e As EventArgs)
        For Each _pole As Control In _Form_Opcje.Controls
            ' Labels and buttons are skipped; every value is written as text, whatever type it had
            ' before.
            If TypeOf _pole Is TextBox OrElse TypeOf _pole Is ComboBox Then Rejestr_Zapisz(_pole.Name, _pole.Text, False)
        Next
        _Form_Opcje.Visible = False
    End Sub
End Class
