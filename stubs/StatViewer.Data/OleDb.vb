' Stand-in for the OLE DB provider (System.Data.OleDb) and the database engine behind it (Access .mdb
' files, SQL Server), which Mono cannot provide: the statistics database is a SQLite file read through
' Mono.Data.Sqlite. Only the members StatViewer calls are here.
' A Jet-style connection string ("Provider=...;Data Source=<path>\StatDB.mdb") opens that file and has
' an empty Database. A server connection string ("Provider=...;Data Source=<folder>;Initial Catalog=<name>",
' or Database=<name>) opens the file <folder>/<name>.mdb and has <name> as its Database.
' The SQL runs as StatViewer writes it; Translate turns what SQLite reads otherwise into SQLite's form.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection

        Private m_sConnectionString As String
        Private m_sDatabase As String = ""
        Friend m_oSqlite As SqliteConnection
        Friend ReadOnly FilePath As String

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(IsNullFunction))
        End Sub

        Public Sub New(ByVal sConnectionString As String)
            m_sConnectionString = sConnectionString
            Dim oBuilder As New Common.DbConnectionStringBuilder()
            oBuilder.ConnectionString = sConnectionString
            Dim oSource As Object = Nothing, oCatalog As Object = Nothing
            oBuilder.TryGetValue("Data Source", oSource)
            If Not oBuilder.TryGetValue("Initial Catalog", oCatalog) Then oBuilder.TryGetValue("Database", oCatalog)
            FilePath = CStr(oSource).Replace("\"c, IO.Path.DirectorySeparatorChar)
            If oCatalog IsNot Nothing Then
                m_sDatabase = CStr(oCatalog)
                FilePath = IO.Path.Combine(FilePath, m_sDatabase & ".mdb")
            End If
            m_oSqlite = New SqliteConnection("Data Source=" & FilePath & ";FailIfMissing=True")
        End Sub

        Public ReadOnly Property ConnectionString() As String
            Get
                Return m_sConnectionString
            End Get
        End Property

        Public ReadOnly Property Database() As String
            Get
                Return m_sDatabase
            End Get
        End Property

        Public Sub Open()
            m_oSqlite.Open()
        End Sub

        Public Sub Close()
            m_oSqlite.Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Public CommandText As String
        Public Connection As OleDbConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal sCommandText As String, ByVal oConnection As OleDbConnection)
            CommandText = sCommandText
            Connection = oConnection
        End Sub

        Public Function ExecuteReader(ByVal eBehavior As CommandBehavior) As OleDbDataReader
            Return New OleDbDataReader(ToSqlite().ExecuteReader(eBehavior))
        End Function

        Friend Function ToSqlite() As SqliteCommand
            Return New SqliteCommand(Translate(CommandText), Connection.m_oSqlite)
        End Function

        ''' <summary>
        ''' ISNULL( becomes the registered OLEDB_ISNULL(; #MM/dd/yyyy# and CONVERT(DATETIME,'MM/dd/yyyy',101)
        ''' become the stored date text 'yyyy-MM-dd'.
        ''' </summary>
        Friend Shared Function Translate(ByVal sSql As String) As String
            sSql = Regex.Replace(sSql, "\bISNULL\s*\(", "OLEDB_ISNULL(", RegexOptions.IgnoreCase)
            Return Regex.Replace(sSql, "(?:#|CONVERT\s*\(\s*DATETIME\s*,\s*')(\d{1,2})/(\d{1,2})/(\d{4})(?:#|'\s*,\s*101\s*\))", _
                Function(m) New Date(CInt(m.Groups(3).Value), CInt(m.Groups(1).Value), CInt(m.Groups(2).Value)) _
                    .ToString("\'yyyy-MM-dd\'", CultureInfo.InvariantCulture), RegexOptions.IgnoreCase)
        End Function
    End Class

    Public Class OleDbDataReader
        Private m_oReader As SqliteDataReader

        Friend Sub New(ByVal oReader As SqliteDataReader)
            m_oReader = oReader
        End Sub

        Public ReadOnly Property HasRows() As Boolean
            Get
                Return m_oReader.HasRows
            End Get
        End Property

        Public Function Read() As Boolean
            Return m_oReader.Read()
        End Function

        Public Function GetString(ByVal i As Integer) As String
            Return m_oReader.GetString(i)
        End Function

        Public Sub Close()
            m_oReader.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Public SelectCommand As OleDbCommand

        ''' <summary>Fills the table "Table" of the data set with the rows of SelectCommand.</summary>
        Public Function Fill(ByVal oDataSet As DataSet) As Integer
            Return New SqliteDataAdapter(SelectCommand.ToSqlite()).Fill(oDataSet)
        End Function
    End Class

    ''' <summary>
    ''' ISNULL as Access (one argument: whether it is null) and SQL Server (two: the first unless null) read it.
    ''' </summary>
    <SqliteFunction(Name:="OLEDB_ISNULL", Arguments:=-1, FuncType:=FunctionType.Scalar)> _
    Friend Class IsNullFunction
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim bNull As Boolean = args(0) Is Nothing OrElse TypeOf args(0) Is DBNull
            If args.Length = 1 Then Return If(bNull, 1, 0)
            Return If(bNull, args(1), args(0))
        End Function
    End Class

End Namespace
