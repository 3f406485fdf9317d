Imports System.IO

''' <summary>"Low Stock" (mail through the mail stand-in) and "Cloud Printing" (Crystal stand-in).</summary>
<Collection("Form1")>
Public Class MailPrintTests
    ''' <summary>
    ''' Each delivered mail appears as one file in this folder, following the Maildir layout;
    ''' FILEUPLOAD_STATE moves its root.
    ''' </summary>
    Private Shared ReadOnly NewMail As String =
        Path.Combine(If(Environment.GetEnvironmentVariable("FILEUPLOAD_STATE"), "/var/tmp/fileupload"), "Maildir", "new")

    ''' <summary>
    ''' Returning an empty list while the folder does not exist lets a count work before any mail
    ''' has arrived.
    ''' </summary>
    Private Shared Function Mails() As String()
        Return If(Directory.Exists(NewMail), Directory.GetFiles(NewMail), New String() {})
    End Function

    ''' <summary>Three items of the company, two at or under their warning level.</summary>
    Private Shared Sub SeedItems()
        ' Old mail files are deleted so that the single-mail check sees only this test's message.
        For Each file In Mails()
            IO.File.Delete(file)
        Next
        ' The last item has no description.
        For Each item In {({"Apples", 2, 5}), ({"Bread", 5, 5}), ({"Cheese", 9, 5}), New Object() {Nothing, 1, 5}}
            ' Each array holds description, quantity and warning level. Apples (2 of 5) and Bread
            ' (5 of 5, at the level) are low, Cheese (9) is not, and the nameless item (1) is low
            ' but has no description.
            Exec(LocalDb, "insert into payroll_accountchart_accountid (companyxid,description2,inventory_qty,inventory_warning_qty) values (@p0,@p1,@p2,@p3)",
                 Company, item(0), item(1), item(2))
        Next
    End Sub

    ''' <summary>
    ''' Reads the email statuses of the company's mailer rows; the waits call it again on each poll.
    ''' </summary>
    Private Shared Function MailerStatuses() As String()
        Return Rows(LocalDb, "select email_status from arcadia_acct_invoice3_mailer where companyxid=@p0", Company).
            Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))).ToArray()
    End Function

    <Fact>
    Sub Low_stock_mails_the_items_at_or_under_their_warning_level()
        ClearDatabases()
        SeedCompany()
        SeedItems()
        Dim form = StartForm()
        Try
            Ui(form, Sub() form.check_low_stock.Checked = True)
            ' The pass shows a message box before mailing. AnswerMessageBox closes it and returns
            ' its text, which must match exactly.
            Assert.Equal("1b", AnswerMessageBox())
            WaitFor(Function() MailerStatuses().Length > 0 AndAlso MailerStatuses().All(Function(s) s = "done"), "the mailer rows marked done")
            ' A fixed pause lets the mail file land after the rows turn done, before the files are
            ' counted.
            Threading.Thread.Sleep(3000)
            Dim files = Mails()
            Assert.Single(files)
            Dim text = File.ReadAllText(files(0))
            Assert.Contains("Low stock report", text)
            ' Each low item once; the item with no description is not given Cheese's.
            Assert.Single(System.Text.RegularExpressions.Regex.Matches(text, "Apples"))
            Assert.Single(System.Text.RegularExpressions.Regex.Matches(text, "Bread"))
            Assert.DoesNotContain("Cheese", text)
            ' There is a single settings row for the box, so checking it does not write the
            ' setting twice.
            Assert.Equal(1, CInt(Scalar(LocalDb, "select count(*) from account_usersettings where location='check_low_stock' and companyxid=@p0", Company)))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Wrong_mail_password_sends_nothing_and_leaves_the_rows_Not_Sent()
        ClearDatabases()
        SeedCompany()
        SeedItems()
        Dim form = StartForm()
        Try
            ' The program keeps the password it loaded; the mail server now knows another one.
            Exec(LocalDb, "update payroll_companyinfo2 set password='changed' where companyxid=@p0", Company)
            Ui(form, Sub() form.check_low_stock.Checked = True)
            ' No row turns done here, so the test waits only for the rows to exist. It then gives
            ' a failed send five seconds before checking that no mail arrived and that every row
            ' reads Not Sent.
            WaitFor(Function() MailerStatuses().Length > 0, "the mailer rows")
            Threading.Thread.Sleep(5000)
            Assert.Empty(Mails())
            Assert.All(MailerStatuses(), Sub(s) Assert.Equal("Not Sent", s))
        Finally
            CloseForm(form)
        End Try
    End Sub
    ''' <summary>
    ''' Adds one unprinted invoice line for this terminal. last_dgroup carries how many lines the
    ''' invoice should have, which lets the test leave an invoice incomplete. table is one of the
    ''' two fixed names used below.
    ''' </summary>
    Private Shared Sub AddLine(table As String, invoice As String, item As Integer, expected As Integer)
        Exec(LocalDb, "insert into " & table & " (printer_status,printer,companyxid,item,invoiceno,last_dgroup,balance,nationality,description) values ('Not Printed',@p0,@p1,@p2,@p3,@p4,'0','0',@p5)",
             Terminal, Company, CStr(item), invoice, CStr(expected), invoice & " line " & item)
    End Sub

    ''' <summary>
    ''' Counts the lines of the invoice still marked Not Printed in the given table.
    ''' </summary>
    Private Shared Function Unprinted(table As String, invoice As String) As Integer
        Return CInt(Scalar(LocalDb, "select count(*) from " & table & " where invoiceno=@p0 and printer_status='Not Printed'", invoice))
    End Function

    <Fact>
    Sub Cloud_printing_prints_each_complete_invoice_and_each_reprint()
        ClearDatabases()
        SeedCompany()
        ' INV-B (first) still misses its third line; INV-A is complete.
        AddLine("arcadia_acct_invoice3", "INV-B", 1, 3)
        AddLine("arcadia_acct_invoice3", "INV-B", 2, 3)
        AddLine("arcadia_acct_invoice3", "INV-A", 1, 2)
        AddLine("arcadia_acct_invoice3", "INV-A", 2, 2)
        ' Printing writes a PrintToPrinter line to the console from background threads. Output
        ' therefore goes to a synchronized writer, and Finally restores the console.
        Dim printed As New StringWriter()
        Dim standardOut = Console.Out
        Console.SetOut(TextWriter.Synchronized(printed))
        ' The form stays Nothing until StartForm returns, so Finally closes only a form that
        ' actually started.
        Dim form As Form1 = Nothing
        Try
            form = StartForm()
            Ui(form, Sub() form.PrintSavedItems.Checked = True)
            WaitFor(Function() Unprinted("arcadia_acct_invoice3", "INV-A") = 0, "INV-A printed")
            Threading.Thread.Sleep(2000)
            ' After INV-A printed and two more seconds passed, INV-B, with two of its three lines,
            ' is still unprinted; adding its third line then lets it print.
            Assert.Equal(2, Unprinted("arcadia_acct_invoice3", "INV-B"))
            AddLine("arcadia_acct_invoice3", "INV-B", 3, 3)
            WaitFor(Function() Unprinted("arcadia_acct_invoice3", "INV-B") = 0, "INV-B printed")
            ' Two reprints wait at once: printing one leaves the other to print.
            AddLine("arcadia_acct_invoice3_reprint", "INV-R", 1, 1)
            AddLine("arcadia_acct_invoice3_reprint", "INV-S", 1, 1)
            WaitFor(Function() Unprinted("arcadia_acct_invoice3_reprint", "INV-R") = 0 AndAlso Unprinted("arcadia_acct_invoice3_reprint", "INV-S") = 0, "the reprints printed")
            Threading.Thread.Sleep(2000)
            Dim lines = printed.ToString().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) l.StartsWith("PrintToPrinter")).ToArray()
            Dim header = "PrintToPrinter pos_invoice_main_80 copies=1 server=server2 database=tellerio_accounting table=arcadia_acct_invoice1 rows="
            ' The expected order is INV-A (2 rows), INV-B (3 rows), then the two reprints of one
            ' row each. TrimEnd drops any trailing carriage return.
            Assert.Equal({header & "2", header & "3", header & "1", header & "1"}, lines.Select(Function(l) l.TrimEnd()).ToArray())
            ' The cloud_print setting is written once for this terminal.
            Assert.Equal(1, CInt(Scalar(LocalDb, "select count(*) from account_usersettings where location='cloud_print' and homepage=@p0", Terminal)))
        Finally
            If form IsNot Nothing Then CloseForm(form)
            Console.SetOut(standardOut)
        End Try
    End Sub
End Class
