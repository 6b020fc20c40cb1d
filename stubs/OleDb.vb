' Stand-in for Jet's OLE DB provider, which can't be had here: the database file is opened with
' SQLite through Mono.Data.Sqlite, and the Jet SQL that the project sends is turned into SQLite's.
Imports System.Data.Common
Imports System.IO
Imports System.Text
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend Inner As SqliteConnection
        Public Property ConnectionString As String

        ' Opens the connection string's Data Source. The Jet password plays no part, and a missing
        ' file fails as with Jet rather than being created empty.
        Public Sub Open()
            Dim builder As New DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            Dim file As String = CStr(builder("Data Source")).Replace("\"c, Path.DirectorySeparatorChar)
            If Not IO.File.Exists(file) Then Throw New FileNotFoundException("Could not find file '" & file & "'.", file)
            Inner = New SqliteConnection("Data Source=" & file)
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                If Inner Is Nothing Then Return ConnectionState.Closed
                Return Inner.State
            End Get
        End Property

        Public Function CreateCommand() As OleDbCommand
            Return New OleDbCommand("", Me)
        End Function
    End Class

    Public Class OleDbCommand
        Private ReadOnly Connection As OleDbConnection
        Public Property CommandText As String

        Sub New(ByVal sql As String, ByVal conn As OleDbConnection)
            CommandText = sql
            Connection = conn
        End Sub

        Friend Function ToSqlite() As SqliteCommand
            Return New SqliteCommand(ToSqliteSql(CommandText), Connection.Inner)
        End Function

        ' Jet's "&" outside quoted literals becomes "||", a bracketed [table.field] becomes
        ' [table].[field], and @@IDENTITY the last id inserted on this connection.
        Friend Shared Function ToSqliteSql(ByVal sql As String) As String
            Dim sb As New StringBuilder
            Dim closer As String = ""
            For Each c As Char In sql.Replace("@@IDENTITY", "last_insert_rowid()")
                If closer = "" AndAlso (c = "'"c OrElse c = "["c) Then
                    closer = If(c = "["c, "]", "'")
                ElseIf c = closer Then
                    closer = ""
                ElseIf closer = "]" AndAlso c = "."c Then
                    sb.Append("].[")
                    Continue For
                ElseIf closer = "" AndAlso c = "&"c Then
                    sb.Append("||")
                    Continue For
                End If
                sb.Append(c)
            Next
            Return sb.ToString
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd = ToSqlite()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
            Return New OleDbDataReader(ToSqlite().ExecuteReader(behavior))
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly Inner As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            Inner = reader
        End Sub

        Public Function GetSchemaTable() As DataTable
            Return Inner.GetSchemaTable()
        End Function

        Public Sub Close()
            Inner.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Friend ReadOnly Inner As New SqliteDataAdapter

        Public WriteOnly Property SelectCommand As OleDbCommand
            Set(ByVal value As OleDbCommand)
                Inner.SelectCommand = value.ToSqlite()
            End Set
        End Property

        Public Function Fill(ByVal ds As DataSet) As Integer
            Return Inner.Fill(ds)
        End Function

        ' Writes the added, changed and deleted rows with the commands that an OleDbCommandBuilder
        ' on this adapter derives from the select command.
        Public Function Update(ByVal dt As DataTable) As Integer
            Return Inner.Update(dt)
        End Function
    End Class

    Public Class OleDbCommandBuilder
        Private ReadOnly Inner As SqliteCommandBuilder

        Sub New(ByVal da As OleDbDataAdapter)
            Inner = New SqliteCommandBuilder(da.Inner)
        End Sub
    End Class
End Namespace
