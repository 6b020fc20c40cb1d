''' <summary>
''' Tests MainModule's start-up and helpers. StartSystem must open the database file that DB.ini
''' names and return an error code when that file is missing. The value helpers turn nulls, money
''' text and dates into the forms the program uses. The combo loaders put a prompt row at the top of
''' the table they are given.
''' </summary>
Public Class MainModuleTests
    <Fact>
    Public Sub StartSystemOpensTheDatabaseThatDbIniNamesOnlyWhenItExists()
        Dim ini As String = Path.Combine(Application.StartupPath, "DB.ini")
        Dim ini2 As String = Path.Combine(Application.StartupPath, "DB2.ini")
        Dim file As String = Path.Combine(Base, "Other.mdb")
        ' A fresh copy goes to Other.mdb, and the default file beside the program then loses its
        ' tSystem row. A row found after start-up therefore proves that DB.ini's file was opened.
        IO.File.Copy(TestDatabase.Create(), file, True)
        ' The file beside the program differs from the one that DB.ini names.
        TestDatabase.Connect().Execute("DELETE FROM tSystem")
        Try
            IO.File.WriteAllText(ini2, "")
            IO.File.WriteAllText(ini, file)
            ' A return of 0 means started, and 2 that the named file does not exist.
            Assert.Equal(0, StartSystem())
            Assert.Equal(1, MainModule.db.Query("SELECT * FROM tSystem").Rows.Count)
            IO.File.WriteAllText(ini, file & ".missing")
            Assert.Equal(2, StartSystem())
        Finally
            ' Removing both ini files sends later tests back to the default database.
            IO.File.Delete(ini)
            IO.File.Delete(ini2)
        End Try
    End Sub

    <Fact>
    Public Sub ValueHelpers()
        Assert.Equal("-", Nz(Nothing, "-"))
        Assert.Equal("-", Nz(DBNull.Value, "-"))
        Assert.Equal("5", Nz(5, "-"))
        ' Digits and the decimal point survive, and text with no digits gives "0".
        Assert.Equal("1234.50", StripNonDigits("$1,234.50"))
        Assert.Equal("0", StripNonDigits("none"))
        Assert.Equal("20261201", makeDBdate("2026-12-01"))
        Assert.Equal("2026-12-01", makeAPPdate("20261201"))
        ' An empty date gives today's date.
        Assert.Equal(Now.ToString("yyyy-MM-dd"), makeAPPdate(""))
    End Sub

    Private Function Horses() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("ID", GetType(Integer))
        dt.Columns.Add("Name")
        dt.Rows.Add(7, "Storm")
        dt.Rows.Add(9, "Pebble")
        Return dt
    End Function

    Private Function Combo() As ComboBox
        Return New ComboBox With {.BindingContext = New BindingContext}
    End Function

    <Fact>
    Public Sub ComboHelpers()
        Dim cmb = Combo(), dt = Horses()
        ' The prompt row is inserted into the table itself with ID 0, so two horses become three
        ' items. "an" goes before "owner", but the check is case-sensitive, so "Owner" gets "a".
        loadCombo(cmb, dt, "owner", "ID", "Name")
        Assert.Equal(3, cmb.Items.Count)
        Assert.Equal({"0", "Select an owner"}, dt.Rows(0).ItemArray.Select(Function(v) CStr(v)))
        dt = Horses()
        loadCombo(Combo(), dt, "Owner", "ID", "Name")
        Assert.Equal("Select a Owner", dt.Rows(0)("Name"))
        dt = Horses()
        loadConsoleCombo(Combo(), dt, "horses", "ID", "Name")
        Assert.Equal("All horses", dt.Rows(0)("Name"))
        Dim plain = Combo()
        ' This loader adds no prompt row, so only the two horses appear.
        loadComboWithoutDesc(plain, Horses(), "horse", "ID", "Name")
        Assert.Equal({"Storm", "Pebble"}, plain.Items.Cast(Of Object).Select(Function(i) plain.GetItemText(i)))

        ' Selection is by value: "9" is Pebble, at index 2 behind the prompt row.
        setCombo(cmb, "9")
        Assert.Equal(2, cmb.SelectedIndex)
        ' No match clears the selection: -1, which Mono's CurrencyManager moves to the first row.
        setCombo(cmb, "5")
        Assert.InRange(cmb.SelectedIndex, -1, 0)
    End Sub
End Class
