Imports System.Configuration
''' <summary>
''' The company database: the connection named "Firma" in the program's settings, opened through
''' the provider that the setting names, and the helpers that read and change its tables.
''' </summary>
Public Module Module_JK_Tabele
    Public _Wspolpraca_Z_Optima As Boolean
    Public _Sprawdzac_Wersje As Boolean
    Private _Connection As DbConnection
    '------------------------------------------------------------------
    ''' <summary>
    ''' Opens the company database; the form's Tag is True when it opened, else the user is told
    ''' why and the Tag is False.
    ''' </summary>
    Public Sub Ustal_Connection(ByVal _Forma As Form, ByVal _Opcja1 As Boolean, ByVal _Kody As String, ByVal _Opcja2 As Boolean)
        Try
            Dim _ustawienie As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("Firma")
            _Connection = DbProviderFactories.GetFactory(_ustawienie.ProviderName).CreateConnection()
            _Connection.ConnectionString = _ustawienie.ConnectionString
            _Connection.Open()
            _Forma.Tag = True
        Catch ex As Exception
            _Forma.Tag = False
            MsgBox("Nie można połączyć się z bazą danych firmy." & vbCrLf & ex.Message, MsgBoxStyle.Critical, _Forma.Text)
        End Try
    End Sub
    '------------------------------------------------------------------
    ''' <summary>
    ''' Rows of SELECT _Pola FROM _Tabela [WHERE _Warunek] [ORDER BY _Sortowanie]; a statement that
    ''' fails is logged and gives an empty table.
    ''' </summary>
    Public Function Tabela_Select(ByVal _Pola As String, ByVal _Tabela As String, ByVal _Warunek As String, ByVal _Sortowanie As String, ByVal _Opcja As Boolean, ByVal _Wartosc As Integer) As DataTable
        Dim _sql As String = "SELECT " & _Pola & " FROM " & _Tabela
        If _Warunek.Trim <> "" Then _sql &= " WHERE " & _Warunek
        If _Sortowanie.Trim <> "" Then _sql &= " ORDER BY " & _Sortowanie
        Dim _wynik As New DataTable
        Try
            Using _polecenie As DbCommand = _Connection.CreateCommand()
                _polecenie.CommandText = _sql
                _wynik.Load(_polecenie.ExecuteReader())
            End Using
        Catch ex As Exception
            Zapisz_Blad(ex, _sql)
            Return New DataTable
        End Try
        Return _wynik
    End Function
    '------------------------------------------------------------------
    ''' <summary>
    ''' Runs the statement and gives the number of rows it changed; one that fails is logged and
    ''' gives -1.
    ''' </summary>
    Public Function Tabela_WykonajPolecenie(ByVal _Sql As String, ByVal _Opcja As Boolean, ByVal _Wartosc As Integer) As Integer
        Try
            Using _polecenie As DbCommand = _Connection.CreateCommand()
                _polecenie.CommandText = _Sql
                Return _polecenie.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Zapisz_Blad(ex, _Sql)
            Return -1
        End Try
    End Function
    '------------------------------------------------------------------
    Private Sub Zapisz_Blad(ByVal ex As Exception, ByVal _Sql As String)
        LOG_Zapisz_do_LOGu(Format(Now, "yyyy-MM-dd HH:mm:ss") & " ; Błąd SQL: " & ex.Message & " ; " & _Sql, "", "Ścieżka do plików LOG")
    End Sub
End Module
