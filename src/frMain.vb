' Turns each row of tmpInvoice into a PDF made from the Crystal Reports invoice, and mails it
' through Outlook when the owner's accounts address contains "@". On load, the command line
' decides whether enableApp runs. enableApp opens the shared DBConnection and shows a summary
' through displayDetails. Button1 then calls ExportInvoicesToPDF. For each invoice it queries
' detail rows, binds them to a new report, exports the PDF into a dated folder and sends it to
' each address. Every database call depends on db, and only enableApp assigns it.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO

Public Class frMain

    ''' <summary>
    ''' Stays Nothing until enableApp runs, so displayDetails and ExportInvoicesToPDF must not run
    ''' before it.
    ''' </summary>
    Public db As DBConnection
    Public Sub ExportInvoicesToPDF()

        Dim sql As String
        sql = "SELECT strInvoiceMessage FROM tSystem"
        Dim dtSystem As DataTable = db.Query(sql)
        ' Reads the first tSystem row. If the query fails, Query returns an empty table and
        ' Rows(0) throws; a DBNull value makes CStr throw.
        Dim message As String = CStr(dtSystem.Rows(0).Item("strInvoiceMessage"))

        ' The inner join leaves out any invoice whose refOwnerID has no matching tOwner row, so
        ' such invoices are never exported.
        sql = "SELECT tmpInvoice.*, tOwner.strAccountsEmail FROM tmpInvoice INNER JOIN tOwner ON tmpInvoice.refOwnerID = tOwner.OwnerIR ORDER BY tmpInvoice.InvoiceIR "
        Dim dtInvoices As DataTable = db.Query(sql)

        Dim path As String
        For Each inv In dtInvoices.Rows
            Label1.TextAlign = ContentAlignment.MiddleCenter
            Label1.Text = "Processing Invoice " & inv!lngInvoiceNo
            ' The loop runs on the UI thread, so DoEvents is what lets the label repaint between
            ' invoices.
            Application.DoEvents()

            Dim crInvoice As New crInvoice

            ' The right join keeps an invoice that has no items, so the query always returns at
            ' least one row per invoice. Three items give three rows; no items give one row with
            ' null item columns. Each company column is a scalar subquery, repeated on every row.
            sql = "SELECT (SELECT tCompany.strName FROM tCompany) AS strName, (SELECT tCompany.strLogoPath FROM tCompany) AS strLogoPath, (SELECT " & _
                " [tCompany.strPostAddress1] & '  ' & [tCompany.strPostAddress2] & '  ' & [tCompany.strPostAddress3] & '  ' & [tCompany.strPostAddress4] & '  ' & [tCompany.strPostAddress5]" & _
                " FROM tCompany) AS PostalAddress, (SELECT tCompany.strPhone1 FROM tCompany) AS strPhone1, (SELECT tCompany.strFax" & _
                " FROM tCompany) AS strFax, (SELECT tCompany.strCell FROM tCompany) AS strCell, (SELECT tCompany.strEmail FROM tCompany) AS strEmail, (SELECT tCompany.strVATNo" & _
                " FROM tCompany) AS strVatNo, tmpInvoice.lngInvoiceNo, tmpInvoice.dblOpeningBalance, tmpInvoice.dteInvoiceDate, tmpInvoiceItem.strHorseName, tmpInvoiceItem.dteDate, tmpInvoiceItem.strDescription, tmpInvoiceItem.dblDebit, tmpInvoiceItem.dblCredit," & _
                " tmpInvoiceItem.strVatIndicator, tmpInvoice.dblClosingBalance, tmpInvoice.dblNinety, tmpInvoice.dblSixty, tmpInvoice.dblThirty, tmpInvoice.dblCurrent," & _
                " tmpInvoice.strPostAddress1 , tmpInvoice.strPostAddress2, tmpInvoice.strPostAddress3, tmpInvoice.strPostAddress4, tmpInvoice.strPostAddress5, tmpInvoice.refOwnerID," & _
                " tmpInvoice.strVATNoOwner, [strTitle] & '. ' & [strInitials] & ' ' & [strSurname] AS OwnerName, tmpInvoiceItem.InvoiceItemIR, [strSurname] & ', ' & [strTitle] & '. ' & [strFName] & '  (' & tmpInvoice.refOwnerID & ')' AS Owner, tmpInvoice.dblVExcl, tmpInvoice.dblVVat, tmpInvoice.dblNV, tmpInvoice.dblTotal " & _
                "FROM tmpInvoiceItem RIGHT JOIN tmpInvoice ON tmpInvoiceItem.refInvoiceID = tmpInvoice.InvoiceIR " & _
                "WHERE tmpInvoice.InvoiceIR = " & CLng(inv!InvoiceIR)

            Dim dtInvoice As DataTable = db.Query(sql)

            ' The report reads only this per-invoice table; the opening message reaches it through
            ' the pMessage parameter.
            crInvoice.SetDataSource(dtInvoice)

            crInvoice.SetParameterValue("pMessage", message)
            Dim CrExportOptions As ExportOptions
            CrExportOptions = New ExportOptions()

            Dim CrDiskFileDestinationOptions As New  _
              DiskFileDestinationOptions()


            CrExportOptions.ExportFormatType = _
              ExportFormatType.PortableDocFormat

            CrExportOptions = crInvoice.ExportOptions
            Dim fName As String
            Dim email As String
            Dim fullPath As String
            ' The date is taken without its time, and slashes in its text become dashes, so the date
            ' can serve as a folder name and part of the file name.
            With CrExportOptions

                ' These settings go on the report's own ExportOptions object, which Export reads.
                .ExportFormatType = ExportFormatType.PortableDocFormat
                .ExportDestinationType = ExportDestinationType.DiskFile
                ' Set the disk file options and export.
                fName = CDate(inv!dteInvoiceDate).ToShortDateString.Replace("/", "-")
                email = Nz(inv!strAccountsEmail, "")
                ' An empty or null address files the PDF under Not Emailed. Any other value goes
                ' under Emailed, even one without "@", but it is only mailed when it contains "@".
                If email = "" Then
                    path = System.AppDomain.CurrentDomain.BaseDirectory & "Invoices\" & fName & "\Not Emailed\"
                Else
                    path = System.AppDomain.CurrentDomain.BaseDirectory & "Invoices\" & fName & "\Emailed\"
                End If
                ' The first name passes through takeOutIllegalCharacters, and the invoice date
                ' ends the name. The result is surname, first name and date.
                fullPath = path & inv!strSurname & " " & takeOutIllegalCharacters(CStr(inv!strFName)) & " " & fName & ".pdf"
                If Not Directory.Exists(path) Then
                    ' CreateDirectory also builds any missing parent levels, such as Invoices and
                    ' the date folder.
                    Directory.CreateDirectory(path)
                End If


                CrDiskFileDestinationOptions.DiskFileName = fullPath
                .DestinationOptions = CrDiskFileDestinationOptions
                crInvoice.Export()
            End With
            Dim myMailLetter As String
            ' The text uses <br> because sendMail puts it in HTMLBody. The signature comes from
            ' strName in the first detail row, which the right join guarantees.
            myMailLetter = "Dear " & inv!strFName & " " & inv!strSurname & ", " & _
                "<br>" & _
                "<br>" & "Find your invoice attached." & _
                "<br>" & _
                "<br>" & _
                "<br>" & "Regards," & _
                "<br>" & dtInvoice.Rows(0).Item("strName")

            If email.Contains("@") Then
                ' The raw field is split on ";", so two addresses joined by a semicolon produce
                ' two separate messages with the same attachment. The pieces are passed as they
                ' are, without trimming.
                Dim allEmails() As String = Split(CStr(inv!strAccountsEmail), ";")
                For Each e As String In allEmails

                    sendMail(fullPath, e, dtInvoice.Rows(0).Item("strName") & " Invoice " & fName, myMailLetter)
                Next

            End If

            ' The report is released each pass, so only one invoice's report is held at a time.
            crInvoice.Dispose()
            crInvoice = Nothing
            dtInvoice.Clear()
            dtInvoice = Nothing
        Next

    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Label1.Text = "Working..."
        ' Disabling the button keeps the DoEvents calls inside the export from letting a second
        ' click start another run.
        Button1.Enabled = False
        ExportInvoicesToPDF()
        Button1.Enabled = True
        Label1.Text = "Done"
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        
        Dim args() As String = System.Environment.GetCommandLineArgs
        If args.Length > 1 Then
            ' The form is enabled only when the first argument equals this fixed value. In every
            ' other case db is never created.
            If args(1) = "dfgh" Then
                enableApp()
            Else
                disableApp()
            End If
        Else
            disableApp()
        End If
    End Sub

    Private Sub enableApp()
        Button1.Enabled = True
        Label1.Text = "Ready"

        ' The parameterless constructor points at the database file in the application folder.
        db = New DBConnection()
        db.Connect()
        displayDetails()

    End Sub

    Private Sub disableApp()
        Button1.Enabled = False
        Label1.Text = "This application must be called from the Velsarix Stable Managment Application to work."
    End Sub

    Private Sub sendMail(ByVal filename As String, ByVal strEmail As String, ByVal strSubject As String, ByVal strBody As String)
        ' Each call creates its own Outlook.Application and sends at once. A failure shows the
        ' file path so it can be sent by hand, and the export loop goes on.
        Label1.Text = "Sending Email"
        Application.DoEvents()
        Try


            Dim ol As New Outlook.Application
            Dim olNs As Outlook.NameSpace
            olNs = ol.GetNamespace("MAPI")
            Dim newMail As Outlook.MailItem
            newMail = CType(ol.CreateItem(Outlook.OlItemType.olMailItem), Outlook.MailItem)

            ' We use the Outbox as the target; feel free to change if need be
            Dim outboxFolder As Outlook.MAPIFolder = olNs.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderOutbox)

            ' Compose the message
            With newMail
                .Recipients.Add(strEmail)
                .Subject = strSubject
                .HTMLBody = strBody

                ' Attach the invoice
                .Attachments.Add(filename)

                ' Send
                .Send()
            End With
        Catch ex As Exception

            MessageBox.Show(Me, "Error sending mail, " & ex.Message & ", Please send file manualy, " & filename)
        End Try

    End Sub

    Public Sub displayDetails()
        Label1.TextAlign = ContentAlignment.MiddleLeft
        Dim strDate As String
        ' Counts invoices by whether the joined owner's accounts address matches the empty
        ' pattern. It also takes the latest invoice date, which names the preview folder.
        Dim sql As String = "Select  (SELECT Count(InvoiceIR) FROM tmpInvoice INNER JOIN tOwner ON tOwner.OwnerIR = tmpInvoice.refOwnerID WHERE strAccountsEmail NOT LIKE '') as CountWithEmail," & _
                            "        (SELECT Count(InvoiceIR) FROM tmpInvoice INNER JOIN tOwner ON tOwner.OwnerIR = tmpInvoice.refOwnerID WHERE strAccountsEmail LIKE '') as CountWithoutEmail," & _
                            "        Max(dteInvoiceDate) as strDate FROM tmpInvoice"
        Dim dt As DataTable = db.Query(sql)
        ' Max returns null when tmpInvoice is empty, which leaves strDate as "". Otherwise the
        ' date gets the same dash format the export uses, so the folders shown match the ones
        ' created for invoices on that date.
        strDate = If(IsDBNull(dt.Rows(0).Item("strDate")), "", CDate(dt.Rows(0).Item("strDate")).ToShortDateString.Replace("/", "-"))
        ' + binds tighter than &, so the two late-bound counts are added before joining the text.
        ' For example, 4 with email and 2 without give "export 6 invoices".
        Label1.Text = "Clicking the export button will export " & dt.Rows(0).Item("CountWithEmail") + dt.Rows(0).Item("CountWithoutEmail") & " invoices. " & vbNewLine & vbNewLine _
                        & "Of these, " & dt.Rows(0).Item("CountWithEmail") & " have email addresses associated and will be emailed and saved to the following folder: " & vbNewLine & System.AppDomain.CurrentDomain.BaseDirectory & "Invoices\" & strDate & "\Emailed\ " & vbNewLine & vbNewLine _
                        & "The remaining " & dt.Rows(0).Item("CountWithoutEmail") & " will be saved to: " & vbNewLine & System.AppDomain.CurrentDomain.BaseDirectory & "Invoices\" & strDate & "\Not Emailed\ "

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Function takeOutIllegalCharacters(ByVal inString As String) As String
        ' Removes characters that are not allowed in Windows file names, plus ' and ;. "O'Brien"
        ' becomes "OBrien".
        inString = Replace(inString, "\", "")
        inString = Replace(inString, "/", "")
        inString = Replace(inString, """", "")
        inString = Replace(inString, "'", "")
        inString = Replace(inString, "<", "")
        inString = Replace(inString, ">", "")
        inString = Replace(inString, "|", "")
        inString = Replace(inString, ":", "")
        inString = Replace(inString, ";", "")
        inString = Replace(inString, "?", "")
        Return inString
    End Function
End Class
