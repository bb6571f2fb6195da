' Stand-in for SQL Server's OLE DB provider, for machines that have none: the few members of
' System.Data.OleDb that CDBUtil and the example call, handed on to SQLite through Microsoft.Data.Sqlite.
' The connection string is SQLite's ("Data Source=news.db"). Of T-SQL it turns only what SQLite lacks:
' "select top n ..." into "select ... limit n", and a "+" outside quoted literals into "||".
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Namespace Global.System.Data.OleDb
    Public Class OleDbConnection
        Implements IDisposable
        Friend ReadOnly Inner As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Inner = New SqliteConnection(connectionString)
        End Sub
        Public Sub Open()
            Inner.Open()
        End Sub
        Public Function BeginTransaction() As OleDbTransaction
            Return New OleDbTransaction(Inner.BeginTransaction())
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class OleDbTransaction
        Friend ReadOnly Inner As SqliteTransaction

        Friend Sub New(ByVal inner As SqliteTransaction)
            Me.Inner = inner
        End Sub
        Public Sub Commit()
            Inner.Commit()
        End Sub
        Public Sub Rollback()
            Inner.Rollback()
        End Sub
    End Class

    Public Class OleDbCommand
        Friend ReadOnly Inner As SqliteCommand

        Public Sub New(ByVal sql As String, ByVal cnn As OleDbConnection, Optional ByVal trans As OleDbTransaction = Nothing)
            Inner = New SqliteCommand(ToSqlite(sql), cnn.Inner, If(trans Is Nothing, Nothing, trans.Inner))
        End Sub
        Public Function ExecuteNonQuery() As Integer
            Return Inner.ExecuteNonQuery()
        End Function

        Private Shared Function ToSqlite(ByVal sql As String) As String
            Dim text As New Text.StringBuilder
            Dim quoted As Boolean = False
            For Each c As Char In sql
                If c = "'"c Then quoted = Not quoted
                text.Append(If(c = "+"c AndAlso Not quoted, "||", c.ToString()))
            Next
            Dim result As String = text.ToString()
            Dim top As Match = Regex.Match(result, "^\s*select\s+top\s+(\d+)\s+", RegexOptions.IgnoreCase)
            If Not top.Success Then Return result
            Return "select " & result.Substring(top.Length) & " limit " & top.Groups(1).Value
        End Function
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly command As OleDbCommand

        Public Sub New(ByVal sql As String, ByVal cnn As OleDbConnection)
            command = New OleDbCommand(sql, cnn)
        End Sub
        ' One column a selected name, typed by its first value that is not NULL; no keys taken from the tables.
        Public Function Fill(ByVal table As DataTable) As Integer
            Dim rows As New List(Of Object())
            Using reader As SqliteDataReader = command.Inner.ExecuteReader()
                While reader.Read()
                    Dim values(reader.FieldCount - 1) As Object
                    reader.GetValues(values)
                    rows.Add(values)
                End While
                For i As Integer = 0 To reader.FieldCount - 1
                    Dim ordinal As Integer = i
                    Dim first As Object = rows.Select(Function(r) r(ordinal)).FirstOrDefault(Function(v) Not IsDBNull(v))
                    table.Columns.Add(reader.GetName(i), If(first Is Nothing, GetType(Object), first.GetType()))
                Next
            End Using
            For Each values As Object() In rows
                table.Rows.Add(values)
            Next
            Return rows.Count
        End Function
    End Class
End Namespace
