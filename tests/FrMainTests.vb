''' <summary>
''' Drives frMain through its buttons and checks the label text, the exported files and the mails in
''' the Outbox. ShowForm rebuilds the database and deletes the Invoices and Outbox folders, so each
''' test sees only its own output. The private enableApp is called through reflection, standing in
''' for the start-up check that would otherwise leave the window refused.
''' </summary>
Public Class FrMainTests
    ' frMain builds its folders as BaseDirectory & "Invoices\", and the Outlook stand-in its Outbox
    ' beside the program.
    Private ReadOnly InvoiceDate As String = New Date(2026, 12, 1).ToShortDateString.Replace("/", "-")
    ''' <summary>
    ''' The expected folder is 1 December 2026 in the current culture's short date form, with
    ''' slashes turned into dashes so it can be a folder name.
    ''' </summary>
    Private ReadOnly Folder As String = Base & "Invoices\" & InvoiceDate & "\"
    Private ReadOnly Outbox As String = Path.Combine(Base, "Outbox")

    ' The test host starts the window without "dfgh", so it opens refused; unless asked not to,
    ' the tests go on behind that check.
    Private Function ShowForm(Optional ByVal enable As Boolean = True) As frMain
        TestDatabase.Create()
        ' Leftover PDFs and .eml files from an earlier test would spoil the counts below.
        If Directory.Exists(Base & "Invoices") Then Directory.Delete(Base & "Invoices", True)
        If Directory.Exists(Outbox) Then Directory.Delete(Outbox, True)
        Dim f As New frMain
        f.Show()
        If enable Then EnableApp(f)
        Return f
    End Function

    Private Sub EnableApp(ByVal f As frMain)
        GetType(frMain).GetMethod("enableApp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, Nothing)
    End Sub

    <Fact>
    Public Sub LoadSumsUpTheWaitingInvoices()
        Using f = ShowForm(False)
            ' Until enableApp runs, the export button stays off and the label explains why.
            Assert.False(f.Button1.Enabled)
            Assert.StartsWith("This application must be called from", f.Label1.Text)
            EnableApp(f)
            Assert.Contains("will export 3 invoices.", f.Label1.Text)
            ' The expected text keeps the trailing space after each folder path.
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
        ' Each entry is the subfolder and file-name prefix, then "|" and the invoice number
        ' expected inside that file.
        For Each invoice In {"Emailed\Smith Anna|1001", "Not Emailed\Jones Carl|1002", "Emailed\Brown Ben|1003"}
            Dim parts = invoice.Split("|"c)
            Dim text = File.ReadAllText(Folder & parts(0) & " " & InvoiceDate & ".pdf")
            Assert.Contains("lngInvoiceNo: " & parts(1), text)
            Assert.Contains("Payment is due within 30 days.", text)
        Next
        Dim recipients = Directory.GetFiles(Outbox, "*.eml").SelectMany(Function(eml) File.ReadAllLines(eml).Where(Function(l) l.StartsWith("To: ")))
        ' Sorted before comparing, since GetFiles gives the .eml files in no set order.
        Assert.Equal({"To: accounts@example.com", "To: anna@example.com", "To: ben@example.com"}, recipients.OrderBy(Function(l) l))
    End Sub

    <Fact>
    Public Sub AddressWithoutAtIsFiledAsEmailedButNotMailedAndNullAsNotEmailed()
        Using f = ShowForm()
            ' Owner 1 gets an address without "@" and owner 2 none at all, before the export runs.
            f.db.Execute("UPDATE tOwner SET strAccountsEmail = 'by post' WHERE OwnerIR = 1")
            f.db.Execute("UPDATE tOwner SET strAccountsEmail = NULL WHERE OwnerIR = 2")
            f.Button1.PerformClick()
        End Using
        Assert.True(File.Exists(Folder & "Emailed\Smith Anna " & InvoiceDate & ".pdf"))
        Assert.True(File.Exists(Folder & "Not Emailed\Jones Carl " & InvoiceDate & ".pdf"))
        ' Only two mails are dropped, and the Outbox was emptied by ShowForm, so both come from
        ' this click.
        Assert.Equal(2, Directory.GetFiles(Outbox, "*.eml").Length)
    End Sub

    <Fact>
    Public Sub ExitClosesTheWindow()
        ' No Using here, since the exit button closes and disposes the form itself.
        Dim f = ShowForm()
        f.Button2.PerformClick()
        Assert.True(f.IsDisposed)
    End Sub
End Class
