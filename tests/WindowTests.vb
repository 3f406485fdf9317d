Imports System.Drawing
Imports System.Reflection

''' <summary>The tray icon, the tool strip, the buttons and menus of the window.</summary>
<Collection("Form1")>
Public Class WindowTests
    ''' <summary>
    ''' The test runs off the UI thread, so WindowState is read through Invoke. Invoke returns
    ''' Object, hence the CType.
    ''' </summary>
    Private Shared Function State(form As Form1) As FormWindowState
        Return CType(form.Invoke(New Func(Of FormWindowState)(Function() form.WindowState)), FormWindowState)
    End Function

    ''' <summary>Raises one of the tray icon's events the way its tray window does.</summary>
    Private Shared Sub Raise(icon As NotifyIcon, method As String, e As EventArgs)
        ' Looks up the non-public instance handler by name through reflection and calls it with e,
        ' since no real mouse click can reach the tray icon here.
        GetType(NotifyIcon).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(icon, {e})
    End Sub

    Private Shared Function Started() As Form1
        ' Gives each test that calls it empty databases with the seeded company, then a started
        ' form.
        ClearDatabases()
        SeedCompany()
        Return StartForm()
    End Function

    <Fact>
    Sub Tray_icon_click_minimizes_and_double_click_brings_the_window_up()
        Dim form = Started()
        Try
            Dim icon = TrayIcon(form)
            ' A single click on the tray icon minimizes the window.
            Ui(form, Sub() Raise(icon, "OnClick", EventArgs.Empty))
            WaitFor(Function() State(form) = FormWindowState.Minimized, "the window minimized", 10)
            ' A double-click raises Click first, then the double-click.
            Ui(form, Sub()
                         ' Both raise calls run in one UI step, so they arrive back to back as a
                         ' real double-click delivers them.
                         Raise(icon, "OnClick", EventArgs.Empty)
                         Raise(icon, "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
                     End Sub)
            ' The double-click must bring the window back to Normal even though the click before
            ' it minimizes it.
            WaitFor(Function() State(form) = FormWindowState.Normal, "the window up", 10)
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Minimize_minimizes_the_window()
        Dim form = Started()
        Try
            ' Starts from Normal so that the minimized state can only come from the label click.
            Ui(form, Sub() form.WindowState = FormWindowState.Normal)
            Ui(form, Sub() form.ToolStripLabel5.PerformClick())
            WaitFor(Function() State(form) = FormWindowState.Minimized, "the window minimized", 10)
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Save_refuses_an_empty_UCN_or_company_then_saves_the_settings_and_loads_again()
        ClearDatabases()
        SeedCompany()
        ' A first save: no UCN yet (a stored one is read back into the box by the reload).
        Exec(LocalDb, "delete from account_usersettings where location='UCN'")
        Dim form = StartForm()
        Try
            ' The click is queued with BeginInvoke because its handler shows a modal message box.
            ' AnswerMessageBox returns that box's text once it appears.
            form.BeginInvoke(Sub() form.ToolStripLabel1.PerformClick())
            Assert.Equal("ucn can't be empty", AnswerMessageBox())
            Ui(form, Sub()
                         form.ucn.Text = "T2"
                         form.companyxid2.Text = ""
                     End Sub)
            ' ToolStripButton1 also saves. With the UCN now filled, the empty main company id is
            ' refused next.
            form.BeginInvoke(Sub() form.ToolStripButton1.PerformClick())
            Assert.Equal("Main Company ID can't be empty", AnswerMessageBox())
            ' A refused save writes no UCN row.
            Assert.Equal(0, CInt(Scalar(LocalDb, "select count(*) from account_usersettings where location='UCN' and homepage='T2'")))

            Ui(form, Sub()
                         form.companyxid2.Text = "C1"
                         form.companyxid3.Text = "C2"
                         form.password.Text = "pw"
                         ' No message box is expected now, so the click runs inside Ui.
                         form.ToolStripButton1.PerformClick()
                     End Sub)
            Dim setting = Function(location As String) Rows(LocalDb, "select homepage,companyxid,companyx from account_usersettings where location=@p0", location)
            ' web_upload takes the companyxid3 box, web_ftp holds C3 (the companyxid4 value loaded
            ' at start), and web_password takes the password box.
            Assert.Equal("C2", setting("web_upload").Rows(0)("homepage"))
            Assert.Equal("C3", setting("web_ftp").Rows(0)("homepage"))
            Assert.Equal("pw", setting("web_password").Rows(0)("homepage"))
            Dim companyRow = setting("web_companyid")
            Assert.Equal(1, companyRow.Rows.Count)
            ' The single web_companyid row holds homepage C3, companyxid C1 and companyx C2, in
            ' the select's column order.
            Assert.Equal({"C3", "C1", "C2"}, companyRow.Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray())
            Assert.Equal("G1", setting("web_companygroup").Rows(0)("homepage"))
            ' Saving leaves one web_companyname row, not a duplicate.
            Assert.Equal(1, setting("web_companyname").Rows.Count)
            ' One UCN row per company id; C2 reaches it only through the reload.
            Dim ucnRows = Rows(LocalDb, "select companyxid from account_usersettings where location='UCN' and homepage='T2' order by companyxid")
            Assert.Equal({"C1", "C2", "C3"}, ucnRows.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))).ToArray())
            ' No UCN row with another code is left.
            Assert.Equal(0, CInt(Scalar(LocalDb, "select count(*) from account_usersettings where location='UCN' and homepage<>'T2'")))
            ' The check-all box is ticked after the save and reload.
            Assert.True(form.CheckBox1.Checked)
            Assert.Equal("T2", form.ucn.Text)

            ' Another code with T2 stored: refused, the box set back, no row written.
            Dim settings = Function() String.Join(";", Rows(LocalDb, "select homepage,location,companyxid from account_usersettings order by location,companyxid,homepage").Rows.Cast(Of DataRow)().Select(Function(r) String.Join(",", r.ItemArray)))
            Dim before = settings()
            ' The box is set to T3 first so that the refusal can be seen setting it back to T2.
            Ui(form, Sub() form.ucn.Text = "T3")
            form.BeginInvoke(Sub() form.ToolStripButton1.PerformClick())
            ' A different code is refused while T2 is stored, and the message names the stored
            ' code.
            Assert.Equal("You already have UCN named: T2", AnswerMessageBox())
            Assert.Equal("T2", form.ucn.Text)
            Assert.Equal(before, settings())
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Clear_Printer_History_marks_every_invoice_and_reprint_printed()
        Dim form = Started()
        Try
            ' Each table gets one row for Company with a NULL printer_status and one row for
            ' company C9 with an empty one.
            For Each table In {"arcadia_acct_invoice3", "arcadia_acct_invoice3_reprint"}
                Exec(LocalDb, "insert into " & table & " (companyxid,printer_status) values (@p0,NULL)", Company)
                Exec(LocalDb, "insert into " & table & " (companyxid,printer_status) values (@p0,'')", "C9")
            Next
            Ui(form, Sub() form.ToolStripLabel2.PerformClick())
            Assert.Equal("Cleared", AnswerMessageBox())
            ' The label then reads Printer log cleared.
            WaitFor(Function() form.ToolStripLabel2.Text = "Printer log cleared", "the label")
            For Each table In {"arcadia_acct_invoice3", "arcadia_acct_invoice3_reprint"}
                ' Both rows in each table end up printed, so the clearing is not limited to the
                ' seeded company and covers both NULL and empty values.
                Assert.Equal(2, CInt(Scalar(LocalDb, "select count(*) from " & table & " where printer_status='printed'")))
            Next
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Enable_advanced_settings_shows_the_password_panel_until_the_right_text()
        Dim form = Started()
        Try
            ' ToolStripLabel3 shows the password panel.
            Ui(form, Sub() form.ToolStripLabel3.PerformClick())
            Assert.True(form.password_panel.Visible)
            ' The handler compares with its own text.
            Ui(form, Sub()
                         form.master_password.Text = "CHANGE_ME"
                         form.ToolStripButton3.PerformClick()
                     End Sub)
            ' The matching text opens Panel12 and hides the password panel.
            Assert.True(form.Panel12.Visible)
            Assert.False(form.password_panel.Visible)
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Pause_turns_Connect_red_and_asks_the_workers_to_stop()
        Dim form = Started()
        Try
            ' Button2 pauses: Button1 turns red with the stopped text, and every listed worker is
            ' asked to cancel.
            Ui(form, Sub() form.Button2.PerformClick())
            Assert.Equal(Color.Red, form.Button1.BackColor)
            Assert.Equal("File Uploading Stoped.....", form.Button1.Text)
            For Each worker In {form.upload_inventory_summary, form.download_inventory, form.Upload_sales, form.download_sales,
                                form.upload_new_stock, form.download_new_stock, form.glcode_update, form.Client_upload,
                                form.Client_download, form.Upload_user, form.Download_user}
                ' CancelAsync sets CancellationPending even when a worker is not running, and it
                ' throws unless WorkerSupportsCancellation is True, so each worker here must allow
                ' cancelling.
                Assert.True(worker.CancellationPending)
            Next
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Set_file_control_and_Show_Set_File_show_the_settings_panel_and_X_hides_it()
        Dim form = Started()
        Try
            ' The settings panel starts hidden. Either menu item shows it, and Button6 hides it.
            Assert.False(form.set_file.Visible)
            Ui(form, Sub() form.SetFileControlToolStripMenuItem.PerformClick())
            Assert.True(form.set_file.Visible)
            Ui(form, Sub() form.Button6.PerformClick())
            Assert.False(form.set_file.Visible)
            Ui(form, Sub() form.ShowSetFileToolStripMenuItem.PerformClick())
            Assert.True(form.set_file.Visible)
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Exit_closes_the_window()
        Dim form = Started()
        Try
            Ui(form, Sub() form.ExitToolStripMenuItem.PerformClick())
            ' The form counts as closed once it is disposed or gone from Application.OpenForms.
            WaitFor(Function() form.IsDisposed OrElse Not Application.OpenForms.Cast(Of Form)().Contains(form), "the window to close", 10)
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Check_All_Sales_Items_ticks_and_clears_its_eleven_boxes()
        Dim form = Started()
        Try
            ' These are the boxes CheckBox1 controls, covering upload, download, deletion and
            ' price boxes alike.
            Dim boxes = {form.Check_upload_stock, form.Check_upload_sales, form.upload_company_info, form.transactions,
                         form.check_upload_inventory, form.check_download_stock, form.Check_download_sales,
                         form.reversed_transaction_chk, form.reverse_transaction, form.chprice, form.chprice2}
            Ui(form, Sub() form.CheckBox1.Checked = True)
            Assert.All(boxes, Sub(box) Assert.True(box.Checked, box.Name))
            Ui(form, Sub() form.CheckBox1.Checked = False)
            Assert.All(boxes, Sub(box) Assert.False(box.Checked, box.Name))
            ' The loops they started stop once their passes under way have ended.
            Threading.Thread.Sleep(5000)
            ' Lines marked update are added only after every box is clear. Five seconds later each
            ' still reads update, so no loop went on uploading them.
            Exec(LocalDb, "insert into arcadia_acct_invoice3 (companyxid,status,invoiceno,internet) values (@p0,'Sale','INV1','update')", Company)
            Exec(LocalDb, "insert into arcadia_acct_invoice3_deleted (companyxid,status,invoiceno,internet) values (@p0,'Sale','D1','update')", Company)
            Exec(LocalDb, "insert into account_generaljournal (companyxid,journaldescription,internet) values (@p0,'Sale 1','update')", Company)
            Exec(LocalDb, "insert into password (companyxid,transaction_description,username,internet) values (@p0,'Administrator','admin','update')", Company)
            Threading.Thread.Sleep(5000)
            For Each table In {"arcadia_acct_invoice3", "arcadia_acct_invoice3_deleted", "account_generaljournal", "password"}
                ' Each table holds only the row just inserted, so Scalar reads that row's value.
                Assert.Equal("update", CStr(Scalar(LocalDb, "select internet from " & table)))
            Next
        Finally
            CloseForm(form)
        End Try
    End Sub
End Class
