''' <summary>
''' Tests DBConnection against a database rebuilt for each test by TestDatabase.Connect, so every
''' test starts from the rows of the SQL script. Reads must return rows, and bad SQL must show one
''' message box and give an empty result instead of throwing. Writes go through Execute, both as SQL
''' and as an edited DataTable, and the results are read back to check them.
''' </summary>
Public Class DBConnectionTests
    <Fact>
    Public Sub QueriesReturnTheRowsOrShowTheErrorAndAnEmptyTableOnBadSql()
        Dim db = TestDatabase.Connect()
        Dim dt = db.Query("SELECT strSurname FROM tmpInvoice ORDER BY InvoiceIR")
        Assert.Equal({"Smith", "Jones", "Brown"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
        Assert.Equal(3, db.query_return_ds("tOwner", "SELECT * FROM tOwner").Tables("tOwner").Rows.Count)
        ' Bad SQL costs exactly one dialog, and Query then gives a table with no columns.
        Assert.Equal(1, DismissDialogs(Sub() Assert.Equal(0, db.Query("SELECT strNothing FROM tNowhere").Columns.Count)))
        ' The DataSet form gives a set with no tables at all.
        Assert.Equal(1, DismissDialogs(Sub() Assert.Equal(0, db.query_return_ds("tOwner", "SELECT strNothing FROM tNowhere").Tables.Count)))
    End Sub

    <Fact>
    Public Sub ExecuteWritesSqlAndDataTables()
        Dim db = TestDatabase.Connect()
        ' Execute with SQL returns the rows affected: two items belong to invoice 1.
        Assert.Equal(2, db.Execute("UPDATE tmpInvoiceItem SET dblCredit = 5 WHERE refInvoiceID = 1"))
        db.Execute("INSERT INTO tOwner (strAccountsEmail) VALUES ('dee@example.com')")
        ' The script holds three owners, as the count above shows, so the insert gets ID 4,
        ' returned as a Long.
        Assert.Equal(4L, db.getLastID())

        Dim owners = db.query_return_ds("tOwner", "SELECT * FROM tOwner ORDER BY OwnerIR").Tables(0)
        owners.Rows(0)("strAccountsEmail") = "changed@example.com"
        owners.Rows(1).Delete()
        owners.Rows.Add(Nothing, "added@example.com")
        ' One change, one delete and one add make three rows written. The Nothing key lets the
        ' database number the new row.
        Assert.Equal(3, db.Execute(owners))
        Dim emails = db.Query("SELECT strAccountsEmail FROM tOwner ORDER BY OwnerIR").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0)))
        ' Owner 2 is gone and the new row follows dee's as ID 5. One address field may hold two
        ' addresses joined by a semicolon.
        Assert.Equal({"changed@example.com", "ben@example.com;accounts@example.com", "dee@example.com", "added@example.com"}, emails)

        Dim system = db.Query("SELECT * FROM tSystem")
        system.Rows(0)("strInvoiceMessage") = "Thank you."
        ' The overload that takes a select string returns -1 here, not a row count, so the write
        ' is checked by reading it back.
        Assert.Equal(-1, db.Execute(system, "SELECT * FROM tSystem"))
        Assert.Equal("Thank you.", db.Query("SELECT strInvoiceMessage FROM tSystem").Rows(0)(0))

        Dim schema = db.getSchema("SELECT * FROM tOwner")
        Assert.True(CBool(schema.Select("ColumnName = 'OwnerIR'")(0)("IsKey")))
        Assert.False(CBool(schema.Select("ColumnName = 'strAccountsEmail'")(0)("IsKey")))
    End Sub
End Class
