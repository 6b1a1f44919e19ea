' Stand-in for the Jet OleDb provider (Microsoft.Jet.OLEDB.4.0), which Mono does not implement.
' It holds only the members that the pages call and hands every statement to SQLite through
' Mono.Data.Sqlite. The connection string's Data Source names the SQLite file. Before a statement
' runs, the parts of Jet's SQL that SQLite lacks are turned into SQLite's own: #date# literals,
' bare NOW, LEN(), UCASE() and + joining strings; parameters are bound by position, as Jet does.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Friend Inner As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Dim source As String = Regex.Match(connectionString, "Data Source\s*=\s*([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value
            ' WAL lets other connections write while a reader is open, as Jet does.
            Inner = New SqliteConnection("Data Source=" & source.Trim() & ";Journal Mode=WAL")
        End Sub

        Public Sub Open()
            Inner.Open()
            Using pragma As New SqliteCommand("PRAGMA busy_timeout=10000", Inner)
                pragma.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub
    End Class

    Public Class OleDbParameter
        Public ParameterName As String
        Public Value As Object

        Public Sub New(ByVal name As String, ByVal value As Object)
            ParameterName = name
            Me.Value = value
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Friend Items As New List(Of OleDbParameter)

        Public Function Add(ByVal parameter As OleDbParameter) As OleDbParameter
            Items.Add(parameter)
            Return parameter
        End Function

        Public Function AddWithValue(ByVal name As String, ByVal value As Object) As OleDbParameter
            Return Add(New OleDbParameter(name, value))
        End Function
    End Class

    Public Class OleDbCommand
        Public ReadOnly Parameters As New OleDbParameterCollection
        Private ReadOnly Sql As String
        Private ReadOnly Connection As OleDbConnection

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            Sql = cmdText
            Me.Connection = connection
        End Sub

        Private Function Prepare() As SqliteCommand
            Dim command As New SqliteCommand(ToSqlite(Sql), Connection.Inner)
            For Each p As OleDbParameter In Parameters.Items
                Dim value As Object = p.Value
                If TypeOf value Is DateTime Then value = CType(value, DateTime).ToString("yyyy-MM-dd HH:mm:ss")
                command.Parameters.Add(New SqliteParameter With {.Value = If(value, DBNull.Value)})
            Next
            Return command
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using command As SqliteCommand = Prepare()
                Return command.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Prepare().ExecuteReader())
        End Function

        ' Rewrites the text outside quoted strings; quoted strings pass as they are.
        Friend Shared Function ToSqlite(ByVal jetSql As String) As String
            Dim result As New StringBuilder
            Dim parts() As String = Regex.Split(jetSql, "('(?:[^']|'')*')")
            For i As Integer = 0 To parts.Length - 1
                If i Mod 2 = 1 Then
                    result.Append(parts(i))
                    Continue For
                End If
                Dim part As String = parts(i)
                If i > 0 Then part = Regex.Replace(part, "^\s*\+", "||")
                If i < parts.Length - 1 Then part = Regex.Replace(part, "\+\s*$", "||")
                part = Regex.Replace(part, "#([^#]+)#", AddressOf DateLiteral)
                part = Regex.Replace(part, "\bNOW\b(\s*\(\s*\))?", "datetime('now','localtime')", RegexOptions.IgnoreCase)
                part = Regex.Replace(part, "\bLEN\s*\(", "LENGTH(", RegexOptions.IgnoreCase)
                part = Regex.Replace(part, "\bUCASE\s*\(", "UPPER(", RegexOptions.IgnoreCase)
                part = Regex.Replace(part, "\?|@\w+", "?")
                result.Append(part)
            Next
            Return result.ToString()
        End Function

        Private Shared Function DateLiteral(ByVal m As Match) As String
            Dim formats() As String = {"d-MMM-yyyy", "d-MMM-yyyy H:m", "d-MMM-yyyy H:m:s"}
            Dim value As DateTime = DateTime.ParseExact(m.Groups(1).Value.Trim(), formats, CultureInfo.InvariantCulture, DateTimeStyles.None)
            Return "'" & value.ToString("yyyy-MM-dd HH:mm:ss") & "'"
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly Inner As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            Inner = reader
        End Sub

        Public ReadOnly Property HasRows As Boolean
            Get
                Return Inner.HasRows
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return Inner(name)
            End Get
        End Property

        Public Function Read() As Boolean
            Return Inner.Read()
        End Function

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Function IsDBNull(ByVal i As Integer) As Boolean
            Return Inner.IsDBNull(i)
        End Function

        Public Function GetString(ByVal i As Integer) As String
            Return DirectCast(Inner.GetValue(i), String)
        End Function

        ''' <summary>
        ''' GetInt32 and GetBoolean convert whatever SQLite returns, such as an Int64 or a numeric
        ''' string. The OleDb reader instead throws InvalidCastException unless the column already
        ''' holds that type.
        ''' </summary>
        Public Function GetInt32(ByVal i As Integer) As Integer
            Return Convert.ToInt32(Inner.GetValue(i))
        End Function

        Public Function GetBoolean(ByVal i As Integer) As Boolean
            Return Convert.ToBoolean(Inner.GetValue(i))
        End Function

        ''' <summary>
        ''' This parses the text that SQLite stores, using the invariant culture. The OleDb reader
        ''' instead throws InvalidCastException for a column that is not a DateTime.
        ''' </summary>
        Public Function GetDateTime(ByVal i As Integer) As DateTime
            Return Convert.ToDateTime(Inner.GetValue(i), CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
