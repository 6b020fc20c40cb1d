Public Class FrMainTests
    ' frMain builds its folders as BaseDirectory & "Invoices\", and the Outlook stand-in its Outbox
    ' beside the program.
    Private ReadOnly Folder As String = Base & "Invoices\2026-12-01\"
    Private ReadOnly Outbox As String = Path.Combine(Base, "Outbox")

    Private Function ShowForm() As frMain
        TestDatabase.Create()
        If Directory.Exists(Base & "Invoices") Then Directory.Delete(Base & "Invoices", True)
        If Directory.Exists(Outbox) Then Directory.Delete(Outbox, True)
        Dim f As New frMain
        f.Show()
        Return f
    End Function

    <Fact>
    Public Sub LoadSumsUpTheWaitingInvoices()
        Using f = ShowForm()
            Assert.Contains("will export 3 invoices.", f.Label1.Text)
            Assert.Contains("Of these, 2 have email addresses associated and will be emailed and saved to the following folder: " & vbNewLine & Folder & "Emailed\ ", f.Label1.Text)
            Assert.Contains("The remaining 1 will be saved to: " & vbNewLine & Folder & "Not Emailed\ ", f.Label1.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ExportFilesAndMailsEachInvoice()
        Using f = ShowForm()
            f.Button1.PerformClick()
            Assert.Equal("Done", f.Label1.Text)
        End Using
        For Each invoice In {"Emailed\Smith Anna|1001", "Not Emailed\Jones Carl|1002", "Emailed\Brown Ben|1003"}
            Dim parts = invoice.Split("|"c)
            Dim text = File.ReadAllText(Folder & parts(0) & " 2026-12-01.pdf")
            Assert.Contains("lngInvoiceNo: " & parts(1), text)
            Assert.Contains("Payment is due within 30 days.", text)
        Next
        Dim recipients = Directory.GetFiles(Outbox, "*.eml").SelectMany(Function(eml) File.ReadAllLines(eml).Where(Function(l) l.StartsWith("To: ")))
        Assert.Equal({"To: accounts@example.com", "To: anna@example.com", "To: ben@example.com"}, recipients.OrderBy(Function(l) l))
    End Sub

    <Fact>
    Public Sub AddressWithoutAtIsFiledAsEmailedButNotMailed()
        Using f = ShowForm()
            f.db.Execute("UPDATE tOwner SET strAccountsEmail = 'by post' WHERE OwnerIR = 1")
            f.Button1.PerformClick()
        End Using
        Assert.True(File.Exists(Folder & "Emailed\Smith Anna 2026-12-01.pdf"))
        Assert.Equal(2, Directory.GetFiles(Outbox, "*.eml").Length)
    End Sub

    <Fact>
    Public Sub ExitClosesTheWindow()
        Dim f = ShowForm()
        f.Button2.PerformClick()
        Assert.True(f.IsDisposed)
    End Sub
End Class
