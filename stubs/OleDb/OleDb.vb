' Stand-in for the Jet OLE DB provider and the Access file engine, which can't be had here (Mono's
' own System.Data.OleDb is not implemented). It holds only the members that Drugs calls, and hands
' the program's SQL, as it is written, on to SQLite (Mono.Data.Sqlite) on the file that the
' connection string names. It is compiled into Drugs as source.
Imports Mono.Data.Sqlite
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' What Jet does and SQLite does not: dates are stored as ISO text, which Mono.Data.Sqlite reads
    ''' back as Date, and a file that does not exist is not created by opening it.
    ''' </summary>
    Friend Module Jet
        Private Const IsoDate As String = "yyyy-MM-dd HH:mm:ss"

        ''' <summary>
        ''' For example, "Provider=...;Data Source=C:\a\Drugs.mdb" gives
        ''' "Data Source=C:/a/Drugs.mdb;FailIfMissing=True" on Linux.
        ''' </summary>
        Friend Function SqliteConnectionString(ByVal connectionString As String, ByVal failIfMissing As Boolean) As String
            Return "Data Source=" & DataSource(connectionString) & ";FailIfMissing=" & failIfMissing
        End Function

        Friend Function DataSource(ByVal connectionString As String) As String
            Dim m As Match = Regex.Match(connectionString, "Data Source=([^;]*)", RegexOptions.IgnoreCase)
            Return m.Groups(1).Value.Replace("\"c, IO.Path.DirectorySeparatorChar)
        End Function

        ''' <summary>
        ''' A quoted literal that reads as a date, such as '12/16/2026 00:00:00' from Date.Today, is
        ''' written as ISO text, as Jet stores it as a date.
        ''' </summary>
        Friend Function Sql(ByVal text As String) As String
            Return Regex.Replace(text, "'([^']*)'",
                Function(m As Match)
                    Dim d As Date
                    If Date.TryParse(m.Groups(1).Value, CultureInfo.CurrentCulture, DateTimeStyles.None, d) Then Return "'" & d.ToString(IsoDate, CultureInfo.InvariantCulture) & "'"
                    Return m.Value
                End Function)
        End Function

        Friend Function ToSqlite(ByVal value As Object) As Object
            If TypeOf value Is Date Then Return CDate(value).ToString(IsoDate, CultureInfo.InvariantCulture)
            Return value
        End Function

        ''' <summary>
        ''' A computed column such as Max(cr_date) has no declared type, so SQLite hands back the ISO
        ''' text; Jet gives a Date.
        ''' </summary>
        Friend Function FromSqlite(ByVal value As Object) As Object
            Dim d As Date
            If TypeOf value Is String AndAlso Date.TryParseExact(CStr(value), IsoDate, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
            Return value
        End Function
    End Module

    Public Class OleDbConnection
        Implements IDisposable
        Friend ReadOnly Conn As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Conn = New SqliteConnection(SqliteConnectionString(connectionString, True))
        End Sub

        Public Sub Open()
            Conn.Open()
        End Sub

        Public Sub Close()
            Conn.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Conn.Dispose()
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of Object)

        ''' <summary>
        ''' OLE DB binds "?" placeholders by position, so the name is not kept.
        ''' </summary>
        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Values.Add(value)
        End Sub
    End Class

    Public Class OleDbCommand
        Public CommandText As String
        Public Connection As OleDbConnection
        Public ReadOnly Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Friend Function ToSqlite() As SqliteCommand
            Dim cmd As New SqliteCommand(Sql(CommandText), Connection.Conn)
            For Each value As Object In Parameters.Values
                cmd.Parameters.Add(New SqliteParameter() With {.Value = Jet.ToSqlite(value)})
            Next
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = ToSqlite()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(ToSqlite().ExecuteReader())
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly Reader As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            Me.Reader = reader
        End Sub

        Public Function Read() As Boolean
            Return Reader.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return FromSqlite(Reader(name))
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return FromSqlite(Reader(ordinal))
            End Get
        End Property

        Public Sub Close()
            Reader.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable
        Private ReadOnly SelectCommand As OleDbCommand

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Using da As New SqliteDataAdapter(SelectCommand.ToSqlite())
                Return da.Fill(dataSet, srcTable)
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
