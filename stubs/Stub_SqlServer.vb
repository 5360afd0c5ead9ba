' Stand-in for SQL Server with the company database, which cannot run here: an ADO.NET provider,
' registered under the invariant name Stub.SqlServer (JKXML2Evbefen.exe.config beside this file),
' that runs the program's T-SQL unchanged on an SQLite file through Mono.Data.Sqlite. The file is
' attached as schema cdn; only what SQLite lacks is rewritten (SELECT top(n) ... becomes
' SELECT ... LIMIT n). A new file gets the tables the program reads, with just the columns it uses.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class Stub_SqlServer_Factory
    Inherits DbProviderFactory
    Public Shared ReadOnly Instance As New Stub_SqlServer_Factory
    Public Overrides Function CreateConnection() As DbConnection
        Return New Stub_SqlServer_Polaczenie
    End Function
End Class
'------------------------------------------------------------------
Public Class Stub_SqlServer_Polaczenie
    Inherits DbConnection
    Private ReadOnly _baza As New SqliteConnection("Data Source=:memory:")
    Private _ustawienie As String = ""
    Private Const _Tabele As String =
        "CREATE TABLE IF NOT EXISTS cdn.TraNag (TrN_TrNID INTEGER PRIMARY KEY, TrN_NumerPelny TEXT, TrN_DataDok DATETIME, TrN_Bufor INTEGER, TrN_PodmiotTyp INTEGER, TrN_PodID INTEGER, TrN_RazemNettoWal DECIMAL);" &
        "CREATE TABLE IF NOT EXISTS cdn.TraElem (TrE_TrEID INTEGER PRIMARY KEY, TrE_TrNId INTEGER, TrE_Lp INTEGER, TrE_TwrNazwa TEXT, TrE_TwrEAN TEXT, TrE_CenaW DECIMAL, TrE_Stawka DECIMAL, TrE_TwrSWW TEXT, TrE_IloscJM DECIMAL);" &
        "CREATE TABLE IF NOT EXISTS cdn.DefAtrybuty (DeA_DeAId INTEGER PRIMARY KEY, DeA_Kod TEXT);" &
        "CREATE TABLE IF NOT EXISTS cdn.DokAtrybuty (DAt_DAtId INTEGER PRIMARY KEY, DAt_Kod TEXT, DAt_DeAId INTEGER, DAt_WartoscTxt TEXT, DAt_TrNId INTEGER);" &
        "CREATE TABLE IF NOT EXISTS cdn.KntAtrybuty (KnA_KnAId INTEGER PRIMARY KEY, KnA_DeAId INTEGER, KnA_PodmiotId INTEGER, KnA_WartoscTxt TEXT);"

    Public Overrides Property ConnectionString As String
        Get
            Return _ustawienie
        End Get
        Set(value As String)
            _ustawienie = value
        End Set
    End Property
    ''' <summary>
    ''' Fixed as cdn whatever the connection string holds, where SqlConnection gives the database
    ''' its connection string names.
    ''' </summary>
    Public Overrides ReadOnly Property Database As String = "cdn"
    Public Overrides ReadOnly Property DataSource As String
        Get
            Return New DbConnectionStringBuilder With {.ConnectionString = _ustawienie}("Data Source")
        End Get
    End Property
    Public Overrides ReadOnly Property ServerVersion As String
        Get
            Return _baza.ServerVersion
        End Get
    End Property
    Public Overrides ReadOnly Property State As ConnectionState
        Get
            Return _baza.State
        End Get
    End Property
    Public Overrides Sub ChangeDatabase(databaseName As String)
        ' Throws, where SqlConnection switches an open connection to the named database.
        Throw New NotSupportedException
    End Sub
    Public Overrides Sub Close()
        _baza.Close()
    End Sub
    Public Overrides Sub Open()
        _baza.Open()
        Using _polecenie As New SqliteCommand("ATTACH DATABASE @plik AS cdn", _baza)
            _polecenie.Parameters.AddWithValue("@plik", DataSource)
            _polecenie.ExecuteNonQuery()
            _polecenie.CommandText = _Tabele
            _polecenie.ExecuteNonQuery()
        End Using
    End Sub
    Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
        Return _baza.BeginTransaction(isolationLevel)
    End Function
    Protected Overrides Function CreateDbCommand() As DbCommand
        Return New Stub_SqlServer_Polecenie(Me, _baza.CreateCommand())
    End Function
End Class
'------------------------------------------------------------------
Public Class Stub_SqlServer_Polecenie
    Inherits DbCommand
    Private _polaczenie As DbConnection
    Private ReadOnly _polecenie As SqliteCommand

    Public Sub New(ByVal _Polaczenie As DbConnection, ByVal _Polecenie As SqliteCommand)
        Me._polaczenie = _Polaczenie
        Me._polecenie = _Polecenie
    End Sub
    ''' <summary>
    ''' The text as the program wrote it; SQLite gets it with top(n) moved to the end as LIMIT n.
    ''' </summary>
    Public Overrides Property CommandText As String
    ''' <summary>
    ''' Only stored and 0 until set, where SqlCommand starts at 30 seconds and ends a command that
    ''' runs longer.
    ''' </summary>
    Public Overrides Property CommandTimeout As Integer
    ''' <summary>
    ''' Only stored; the text always runs as plain SQL, where SqlCommand can run a stored procedure
    ''' by its name.
    ''' </summary>
    Public Overrides Property CommandType As CommandType
    Public Overrides Property DesignTimeVisible As Boolean
    Public Overrides Property UpdatedRowSource As UpdateRowSource
    Protected Overrides Property DbConnection As DbConnection
        Get
            Return _polaczenie
        End Get
        Set(value As DbConnection)
            _polaczenie = value
        End Set
    End Property
    Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
        Get
            Return _polecenie.Parameters
        End Get
    End Property
    Protected Overrides Property DbTransaction As DbTransaction
        Get
            Return _polecenie.Transaction
        End Get
        Set(value As DbTransaction)
            _polecenie.Transaction = value
        End Set
    End Property
    Public Overrides Sub Cancel()
        _polecenie.Cancel()
    End Sub
    ''' <summary>
    ''' Does nothing, where SqlCommand prepares the statement on the server.
    ''' </summary>
    Public Overrides Sub Prepare()
    End Sub
    Protected Overrides Function CreateDbParameter() As DbParameter
        Return _polecenie.CreateParameter()
    End Function
    Private Function Polecenie_SQLite() As SqliteCommand
        _polecenie.CommandText = Regex.Replace(CommandText, "^\s*select\s+top\s*\(\s*(\d+)\s*\)(.*)$", "SELECT$2 LIMIT $1", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Return _polecenie
    End Function
    Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
        Return Polecenie_SQLite().ExecuteReader(behavior)
    End Function
    Public Overrides Function ExecuteNonQuery() As Integer
        Return Polecenie_SQLite().ExecuteNonQuery()
    End Function
    Public Overrides Function ExecuteScalar() As Object
        Return Polecenie_SQLite().ExecuteScalar()
    End Function
End Class
