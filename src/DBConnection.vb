Imports System.Data.OleDb

''' <summary>
''' Wraps one OLE DB connection to a Jet database file, the one given or else the one in the
''' application folder. Every query and update runs on the connection opened by Connect, and none
''' of them close it.
''' </summary>
Public Class DBConnection
    ' Declaration of OLE DB Connectivity components 
    Private OledbConn As OleDbConnection
    Private OleDbComm As OleDbCommand
    Private OleDbString As String

    Private SqlString As String

    ' Constructor
    Sub New(ByVal strDatabase As String, ByVal strWorkgroup As String)
        '' create an instance of OleDbConnection object 
        OleDbString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDatabase & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD"
    End Sub

    ''' <summary>
    ''' The database file is always looked up next to the executable, so the working directory has
    ''' no effect on which file is opened.
    ''' </summary>
    Sub New()
        '' create an instance of OleDbConnection object 
        OleDbString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
        System.AppDomain.CurrentDomain.BaseDirectory & "\VelsarixData.mdb" & _
        ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD"
    End Sub


    ''' <summary>
    ''' Connect to database using specified method
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Connect()

        ' Connect must run before any other member. Until then the connection field is Nothing.
        ConnectOleDb()

    End Sub

    Public Function connState() As ConnectionState
        ' Throws if Connect was never called, since the connection object is only created there.
        Return OledbConn.State
    End Function

    ''' <summary>
    ''' Close the currently open OleDb connection
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Close()
        ' Errors are swallowed, so calling Close before Connect or twice shows nothing.
        Try
            OledbConn.Close()
        Catch ex As Exception
        End Try
       
    End Sub


    ''' <summary>
    ''' Connect to Access DB using the Ole DB connection method
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ConnectOleDb()
        ' A failed open only shows a message box. The caller gets no exception, and later queries
        ' return empty results.
        Try
            OledbConn = New OleDbConnection()
            OledbConn.ConnectionString = OleDbString
            OledbConn.Open()
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Query the tempDB using the connection method that is currently being used
    ''' </summary>
    ''' <param name="sql">The SQL String to execute, must be LocalDB/Access</param>
    ''' <returns> datatable object containing the results</returns>
    ''' <remarks></remarks>
    Public Function Query(ByVal sql As String) As DataTable

        ' Any error, whether a closed connection or bad SQL, is shown in a message box and yields an
        ' empty DataTable with no columns. Callers that read Rows(0) will then throw.
        Return QueryOleDB(sql)


    End Function

    Public Function query_return_ds(ByVal strName As String, ByVal sql As String) As DataSet
        Return QueryOleDB_DS(strName, sql)
    End Function


    ''' <summary>
    ''' Query the database using OLEDB
    ''' DOES NOT CLOSE THE CONNECTION - CLOSE AFTER YOURE DONE!!
    ''' </summary>
    ''' <param name="sql">DB SQL string</param>
    ''' <returns>datatable containing results</returns>
    ''' <remarks></remarks>
    Private Function QueryOleDB(ByVal sql As String) As DataTable
        Try
            Dim da As New OleDbDataAdapter
            Dim ds As New DataSet
            da.SelectCommand = New System.Data.OleDb.OleDbCommand(sql, OledbConn)
            Dim dp As OleDbCommandBuilder = New OleDbCommandBuilder(da)
            da.Fill(ds)
            ' Only the first result set is returned.
            Dim dt As DataTable = ds.Tables(0)
            Return dt
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & sql)
            Return New DataTable
        Finally
        End Try
    End Function

    Private Function QueryOleDB_DS(ByVal strName As String, ByVal sql As String) As DataSet
        Try
            Dim da As New OleDbDataAdapter
            Dim ds As New DataSet(strName)
            da.SelectCommand = New System.Data.OleDb.OleDbCommand(sql, OledbConn)
            Dim dp As OleDbCommandBuilder = New OleDbCommandBuilder(da)
            da.Fill(ds)
            ' The first table takes the same name as the DataSet so it can be looked up by that
            ' name.
            ds.Tables(0).TableName = strName
            Return ds
        Catch ex As Exception
            ' On failure the error is shown and the DataSet carries the name but has no tables.
            MsgBox(ex.Message & vbNewLine & sql)
            Return New DataSet(strName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Update, Inser or Delete (table design) query
    ''' </summary>
    ''' <param name="sql">The LocalDB/Access SQL string</param>
    ''' <returns>Returns on success, on failure returns 0. -1 if no update was required</returns>
    ''' <remarks></remarks>
    Public Function Execute(ByVal sql As String) As Integer

        ' The count comes from ExecuteNonQuery. On error a message box is shown and the result is
        ' 0.
        Return UpdateOleDB(sql)

    End Function


    ''' <summary>
    ''' Update the database using the datatable provided
    ''' </summary>
    ''' <param name="dt">The datatable to export to the DB</param>
    ''' <returns>Returns the number of rows affected, 0 on failure</returns>
    ''' <remarks></remarks>
    Public Function Execute(ByVal dt As DataTable) As Integer
        Return UpdateOleDB(dt)

    End Function

    ''' <summary>
    ''' Use the provided datatable to add/update an entry in the DB table.
    ''' </summary>
    ''' <param name="dt">The datatable to update with</param>
    ''' <param name="sql">The SQL statment. This is used to specify which entry to update/insert/delete - It does not update, instert or delete by itself.</param>
    ''' <returns>-1 on success, 0 on failure</returns>
    ''' <remarks></remarks>
    Public Function Execute(ByVal dt As DataTable, ByVal sql As String) As Integer

        ' UpdateOleDB returns a Boolean. CInt turns True into -1 and False into 0, which gives the
        ' documented result.
        Return CInt(UpdateOleDB(dt, sql))

    End Function


    ''' <summary>
    ''' Update, Inser or Delete (table design) query via OLEDB
    ''' </summary>
    ''' <param name="sql">The LocalDB/Access SQL string</param>
    ''' <returns>Returns the number of rows affected. -1 if no update was required</returns>
    ''' <remarks></remarks>
    Private Function UpdateOleDB(ByVal sql As String) As Integer
        Try
            OleDbComm = OledbConn.CreateCommand()
            OleDbComm.CommandText = sql
            ' Assigning to the function name sets the result. If an exception comes first, the
            ' Integer default of 0 is returned.
            UpdateOleDB = OleDbComm.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Use the provided datatable to add/update an entry in the DB table using oleDB connection
    ''' </summary>
    ''' <param name="dt">The datatable to update with</param>
    ''' <returns>Rows affected</returns>
    ''' <remarks></remarks>
    Private Function UpdateOleDB(ByVal dt As DataTable) As Integer

        Try
            Dim da As New OleDbDataAdapter
            ' The select text is built from dt.TableName, so that name must be a table in the
            ' database. The command builder derives the INSERT, UPDATE and DELETE commands from
            ' it, which needs a primary key in that table.
            da.SelectCommand = New System.Data.OleDb.OleDbCommand("SELECT * FROM " & dt.TableName, OledbConn)
            Dim dp As OleDbCommandBuilder = New OleDbCommandBuilder(da)
            ' Returns the number of rows saved, or 0 after an error message.
            UpdateOleDB = da.Update(dt)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Use the provided datatable to add/update an entry in the DB table. Uses OLEDB for execution
    ''' </summary>
    ''' <param name="dt">The datatable containing the row to add/update</param>
    ''' <param name="sql">The SQL Update/insert/delete request</param>
    ''' <returns>TRUE or FALSE</returns>
    ''' <remarks></remarks>
    Public Function UpdateOleDB(ByVal dt As DataTable, ByVal sql As String) As Boolean
        Try
            Dim da As New OleDbDataAdapter
            da.SelectCommand = New System.Data.OleDb.OleDbCommand(sql, OledbConn)
            ' The builder only reads the table and key columns from sql, so sql must select from
            ' the single table being changed. Only the rows in dt are written.
            Dim dp As OleDbCommandBuilder = New OleDbCommandBuilder(da)
            da.Update(dt)
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message & " " & sql)
            Return False
        End Try
        
    End Function


    ''' <summary>
    ''' Query the database connection using the current connection method to find the column names and data types
    ''' </summary>
    ''' <param name="sql">Database: Microsoft Access SQL string</param>
    ''' <returns>datatable containing the DT schema</returns>
    ''' <remarks></remarks>
    Public Function getSchema(ByVal sql As String) As DataTable

        Return getSchemaOleDb(sql)

    End Function


    ''' <summary>
    ''' Query the schema of the database, to find out the properties of the DB - column name, column type, etc.
    ''' </summary>
    ''' <param name="sql">the SQL Command to use</param>
    ''' <returns>A datatable containing the schema</returns>
    ''' <remarks></remarks>
    Private Function getSchemaOleDb(ByVal sql As String) As DataTable
        Dim oleDbCmd As OleDbCommand
        Dim oleDBReader As OleDbDataReader
        Dim dt As DataTable

        oleDbCmd = New OleDbCommand(sql, OledbConn)
        Try
            ' KeyInfo makes the schema include key and base-table details such as IsKey.
            oleDBReader = oleDbCmd.ExecuteReader(CommandBehavior.KeyInfo)
            dt = oleDBReader.GetSchemaTable()
            ' An open reader blocks other commands on the same connection.
            oleDBReader.Close()
            Return dt
        Catch ex As Exception
            ' After an error the function ends without a Return, so the caller receives Nothing.
            MsgBox(ex.Message & vbNewLine & sql)
        End Try
        
    End Function

    ''' <summary>
    ''' get the last auto_number/id value auto_inserted
    ''' Best to run directly after a sucessful insert 
    ''' If there is a chance that another insert has been run in between (after previously inserting a value) you cannot rely on this method being accurate
    ''' </summary>
    ''' <returns>long containing the auto_id of last insert command</returns>
    ''' <remarks></remarks>
    Public Function getLastID() As Long
        ' Jet keeps @@IDENTITY per connection, so this must run on the same open connection as the
        ' insert.
        Dim dt As DataTable = QueryOleDB("SELECT @@IDENTITY")
        ' An empty result also gives 0, so 0 means no ID was found.
        If dt.Rows.Count > 0 Then
            Return Nz(dt.Rows(0)(0), 0)
        Else : Return 0
        End If

    End Function
End Class
