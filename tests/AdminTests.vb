Imports System.Reflection

''' <summary>The admin items behind the master password panel and the Administrator password.</summary>
<Collection("Form1")>
Public Class AdminTests
    ''' <summary>
    ''' This text must match neither the master password nor the "adm1" Administrator password
    ''' inserted by DeleteAllRecords, so that it is refused by both panels.
    ''' </summary>
    Private Const WrongPassword As String = "guess"

    ''' <summary>Types the password into the master password box and clicks "login".</summary>
    Private Shared Sub Login(form As Form1, password As String)
        Ui(form, Sub()
                     form.master_password.Text = password
                     form.Button9.PerformClick()
                 End Sub)
    End Sub

    ''' <summary>Clicks a menu item whose handler opens a message box, and returns that box's text.</summary>
    Private Shared Function ClickForMessage(form As Form1, item As ToolStripItem) As String
        ' The click is queued rather than run and awaited, because the handler stays inside a
        ' modal message box until it is answered. The test thread must stay free to read and close
        ' that box through AnswerMessageBox.
        form.BeginInvoke(New Action(Sub() item.PerformClick()))
        Return AnswerMessageBox()
    End Function

    Private Shared Function Count(db As String, table As String) As Integer
        ' The table name is pasted into the SQL as is, so callers pass only the fixed table names
        ' used in these tests.
        Return CInt(Scalar(db, "select count(*) from " & table))
    End Function

    <Fact>
    Sub login_hides_the_password_panel_only_for_the_master_password_also_by_Enter()
        ClearDatabases()
        SeedCompany()
        Dim form = StartForm()
        Try
            ' The admin item only opens the password panel when no one is logged in; the rest of
            ' the test checks how the panel goes away.
            Ui(form, Sub() form.DeleteEntireRecordOnThisSystemToolStripMenuItem.PerformClick())
            Assert.True(form.password_panel.Visible)
            Ui(form, Sub() form.master_password.Text = WrongPassword)
            ' Queued like ClickForMessage because the wrong password makes the login handler show
            ' a message box; the panel must still be visible after it is answered.
            form.BeginInvoke(New Action(Sub() form.Button9.PerformClick()))
            Assert.Equal("Please enter password", AnswerMessageBox())
            Assert.True(form.password_panel.Visible)
            ' Typing in the box makes "login" the Enter key's button.
            Ui(form, Sub() form.master_password.Text = MasterPassword)
            Assert.Same(form.Button9, form.AcceptButton)
            ' Clicking AcceptButton stands in for pressing Enter in the box; with the master
            ' password the panel hides.
            Ui(form, Sub() form.AcceptButton.PerformClick())
            Assert.False(form.password_panel.Visible)
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Delete_all_Sales_Record_needs_the_master_password()
        ClearDatabases()
        SeedCompany()
        Exec(LocalDb, "insert into arcadia_acct_invoice3 (companyxid,invoiceno) values (@p0,'INV1')", Company)
        Dim form = StartForm()
        Try
            ' Before login, this item deletes nothing and only shows the password panel, as the
            ' count of 1 below proves.
            Ui(form, Sub() form.DeleteAllSalesRecordOnThisPCToolStripMenuItem.PerformClick())
            Assert.True(form.password_panel.Visible)
            Assert.Equal(1, Count(LocalDb, "arcadia_acct_invoice3"))
            Login(form, MasterPassword)
            ' After login, the same item empties the local sales table and reports "done".
            Assert.Equal("done", ClickForMessage(form, form.DeleteAllSalesRecordOnThisPCToolStripMenuItem))
            Assert.Equal(0, Count(LocalDb, "arcadia_acct_invoice3"))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Delete_all_Stocks_needs_the_master_password()
        ClearDatabases()
        SeedCompany()
        Exec(LocalDb, "insert into arcadia_acct_invoice3_stock (companyxid,invoiceno) values (@p0,'ST1')", Company)
        Dim form = StartForm()
        Try
            ' Unlike the sales and inventory items, this item answers a click before login with a
            ' message box instead of the password panel.
            Assert.Equal("Please enter admin password", ClickForMessage(form, form.DeleteAllStocksOnThePCToolStripMenuItem))
            Assert.Equal(1, Count(LocalDb, "arcadia_acct_invoice3_stock"))
            Login(form, MasterPassword)
            Assert.Equal("done", ClickForMessage(form, form.DeleteAllStocksOnThePCToolStripMenuItem))
            Assert.Equal(0, Count(LocalDb, "arcadia_acct_invoice3_stock"))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Delete_all_Inventory_needs_the_master_password()
        ClearDatabases()
        SeedCompany()
        ' Inventory rows live in payroll_accountchart_accountid; the description value only makes
        ' the row a valid insert.
        Exec(LocalDb, "insert into payroll_accountchart_accountid (companyxid,description2) values (@p0,'Soap')", Company)
        Dim form = StartForm()
        Try
            Ui(form, Sub() form.DeleteAllInventoryOnThisPCToolStripMenuItem.PerformClick())
            Assert.True(form.password_panel.Visible)
            Assert.Equal(1, Count(LocalDb, "payroll_accountchart_accountid"))
            Login(form, MasterPassword)
            Assert.Equal("done", ClickForMessage(form, form.DeleteAllInventoryOnThisPCToolStripMenuItem))
            Assert.Equal(0, Count(LocalDb, "payroll_accountchart_accountid"))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Delete_All_User_Settings_needs_the_master_password()
        ClearDatabases()
        SeedCompany()
        Dim form = StartForm()
        Try
            Assert.Equal("Please enter admin password", ClickForMessage(form, form.ToolStripMenuItem1))
            ' After SeedCompany the local account_usersettings table holds three rows; a refused
            ' click must leave all of them.
            Assert.Equal(3, Count(LocalDb, "account_usersettings"))
            Login(form, MasterPassword)
            Assert.Equal("done", ClickForMessage(form, form.ToolStripMenuItem1))
            Assert.Equal(0, Count(LocalDb, "account_usersettings"))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Delete_other_online_updates_except_stamps_the_exempt_computer_on_the_online_rows()
        ClearDatabases()
        SeedCompany()
        ' Each online row starts marked for terminals T1 and T2. The three items below must
        ' rewrite exactly this internet column, and only when both the password and an exempt
        ' computer are given.
        Exec(OnlineDb, "insert into payroll_accountchart_accountid (companyxid,description2,internet) values (@p0,'Soap','T1 T2')", Company)
        Exec(OnlineDb, "insert into arcadia_acct_invoice3 (companyxid,invoiceno,internet) values (@p0,'INV1','T1 T2')", Company)
        Exec(OnlineDb, "insert into arcadia_acct_invoice3_stock (companyxid,invoiceno,internet) values (@p0,'ST1','T1 T2')", Company)
        Dim tables = {"payroll_accountchart_accountid", "arcadia_acct_invoice3", "arcadia_acct_invoice3_stock"}
        Dim form = StartForm()
        Try
            Dim items As ToolStripItem() = {form.DeleteOtherUpdatesExceptServerToolStripMenuItem, form.DeleteOtherSalesUpdatesExceptToolStripMenuItem, form.DeleteOtherOnlineStocksUpdatesExceptToolStripMenuItem}
            ' The exempt computer is filled in first, so the first round of clicks fails on the
            ' missing password alone.
            Ui(form, Sub() form.except.Text = "T9")
            ' The first item opens the password panel, while the other two answer with a message
            ' box; no table changes either way.
            Ui(form, Sub() items(0).PerformClick())
            Assert.True(form.password_panel.Visible)
            Assert.Equal("Please enter admin password", ClickForMessage(form, items(1)))
            Assert.Equal("Please enter admin password", ClickForMessage(form, items(2)))
            Login(form, MasterPassword)
            ' Logged in but with an empty exempt box, every item refuses, and the loop below
            ' proves the rows still read "T1 T2".
            Ui(form, Sub() form.except.Text = "")
            For Each item In items
                Assert.Equal("Input the computer on exemption", ClickForMessage(form, item))
            Next
            For Each table In tables
                Assert.Equal("T1 T2", Scalar(OnlineDb, "select internet from " & table))
            Next
            ' With both conditions met, each of the three items reports "DONE".
            Ui(form, Sub() form.except.Text = "T9")
            For Each item In items
                Assert.Equal("DONE", ClickForMessage(form, item))
            Next
            ' Other terminals (and this one's download loops, which then add " T1") take them again.
            For Each table In tables
                ' StartsWith is used because the form's download loops may append this terminal's
                ' own mark after "T9" before the query runs.
                Assert.StartsWith("T9", CStr(Scalar(OnlineDb, "select internet from " & table)))
            Next
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Reupload_Company_Info_and_Usernames_mark_the_online_rows_for_update()
        ClearDatabases()
        SeedCompany()
        ' Company info and usernames use the same internet column; before login both items refuse
        ' and the rows keep "T1 T2".
        Exec(OnlineDb, "insert into payroll_companyinfo (companyxid,internet) values (@p0,'T1 T2')", Company)
        Exec(OnlineDb, "insert into password (companyxid,username,internet) values (@p0,'clerk','T1 T2')", Company)
        Dim form = StartForm()
        Try
            Assert.Equal("Please enter admin password", ClickForMessage(form, form.ToolStripMenuItem2))
            Assert.Equal("Please enter admin password", ClickForMessage(form, form.ToolStripMenuItem3))
            Assert.Equal("T1 T2", Scalar(OnlineDb, "select internet from payroll_companyinfo"))
            Assert.Equal("T1 T2", Scalar(OnlineDb, "select internet from password"))
            Login(form, MasterPassword)
            ' After login, each item sets the online row's internet column to the single word
            ' "update" and reports "Done".
            Assert.Equal("Done", ClickForMessage(form, form.ToolStripMenuItem2))
            Assert.Equal("Done", ClickForMessage(form, form.ToolStripMenuItem3))
            Assert.Equal("update", Scalar(OnlineDb, "select internet from payroll_companyinfo"))
            Assert.Equal("update", Scalar(OnlineDb, "select internet from password"))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Delete_entire_record_shows_the_admin_panel_and_X_hides_it()
        ClearDatabases()
        SeedCompany()
        Dim form = StartForm()
        Try
            ' Panel12 holds the Administrator buttons (Button7 and Button10); it starts hidden and
            ' Button8 acts as its X.
            Assert.False(form.Panel12.Visible)
            Ui(form, Sub() form.DeleteEntireRecordOnThisSystemToolStripMenuItem.PerformClick())
            Assert.True(form.Panel12.Visible)
            Assert.True(form.Button7.Visible)
            Ui(form, Sub() form.Button8.PerformClick())
            Assert.False(form.Panel12.Visible)
        Finally
            CloseForm(form)
        End Try
    End Sub

    ''' <summary>
    ''' A wrong Administrator password does nothing; the right one asks three times, a No
    ''' stops, three Yes run the procedure on db.
    ''' </summary>
    Private Sub DeleteAllRecords(button As Func(Of Form1, Button), db As String, question As String)
        ClearDatabases()
        SeedCompany()
        ' The Administrator password is always read from the local database, even when the records
        ' to delete are in the online one.
        Exec(LocalDb, "insert into password (companyxid,username,password) values (@p0,'Administrator','adm1')", Company)
        Exec(db, "insert into arcadia_acct_invoice3 (companyxid,invoiceno) values (@p0,'INV1')", Company)
        Dim form = StartForm()
        Try
            Ui(form, Sub() form.DeleteEntireRecordOnThisSystemToolStripMenuItem.PerformClick())
            ' Clicked and awaited in one step because a wrong password must show nothing;
            ' MessageBoxes then proves no box opened.
            Ui(form, Sub()
                         form.txtpassword.Text = WrongPassword
                         button(form).PerformClick()
                     End Sub)
            Assert.Empty(MessageBoxes())
            Ui(form, Sub() form.txtpassword.Text = "adm1")
            ' Queued because the right password starts the chain of confirmation boxes that the
            ' test thread answers below.
            form.BeginInvoke(New Action(Sub() button(form).PerformClick()))
            ' The first Yes leads to the same question again, and a No at the second question
            ' stops the chain before anything is deleted.
            Assert.Equal(question, AnswerMessageBox(answer:="Yes"))
            Assert.Equal(question, AnswerMessageBox(answer:="No"))
            Assert.Equal(1, Count(db, "arcadia_acct_invoice3"))
            form.BeginInvoke(New Action(Sub() button(form).PerformClick()))
            ' A fresh click needs three Yes answers in a row before the procedure runs and its
            ' success box appears.
            For i = 1 To 3
                Assert.Equal(question, AnswerMessageBox(answer:="Yes"))
            Next
            Assert.Equal("SQL querry executed successfuly", AnswerMessageBox())
            Assert.Equal(0, Count(db, "arcadia_acct_invoice3"))
            ' One row still remains in the local password table after the delete, including when
            ' db is LocalDb itself.
            Assert.Equal(1, Count(LocalDb, "password"))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Delete_all_records_on_this_system_runs_delete_all_after_the_password_and_three_Yes()
        DeleteAllRecords(Function(f) f.Button7, LocalDb, "Do you want to empty all records on this system")
    End Sub

    <Fact>
    Sub Delete_all_records_on_the_cloud_runs_delete_all_online_after_the_password_and_three_Yes()
        DeleteAllRecords(Function(f) f.Button10, OnlineDb, "Do you want to empty all records on the cloud")
    End Sub

    <Fact>
    Sub New_Records_stays_ticked_only_with_the_master_password_and_an_exempt_computer()
        ClearDatabases()
        SeedCompany()
        Dim form = StartForm()
        Try
            Ui(form, Sub() form.master_password.Text = WrongPassword)
            ' Ticking is queued because the handler answers the wrong password with a message box.
            form.BeginInvoke(New Action(Sub() form.new_records.Checked = True))
            ' Clearing the box raises the handler again, which asks once more.
            Assert.Equal("Please enter password", AnswerMessageBox())
            Assert.Equal("Please enter password", AnswerMessageBox())
            ' The box clears only after both message boxes are answered; WaitFor polls until then,
            ' with 10 as its limit.
            WaitFor(Function() Not form.new_records.Checked, "the box to clear", 10)
            Ui(form, Sub()
                         ' Now the password is right but no exempt computer is given, so the same
                         ' tick-then-untick cycle repeats with the other message.
                         form.master_password.Text = MasterPassword
                         form.except.Text = ""
                     End Sub)
            form.BeginInvoke(New Action(Sub() form.new_records.Checked = True))
            Assert.Equal("Input the computer on exemption", AnswerMessageBox())
            Assert.Equal("Input the computer on exemption", AnswerMessageBox())
            WaitFor(Function() Not form.new_records.Checked, "the box to clear", 10)
            ' With both the master password and an exempt computer set, no message box is
            ' expected, so the tick is done directly.
            Ui(form, Sub()
                         form.except.Text = "T9"
                         form.new_records.Checked = True
                     End Sub)
            Assert.True(form.new_records.Checked)
            ' Ticking the box this way does not open the password panel.
            Assert.False(form.password_panel.Visible)
        Finally
            CloseForm(form)
        End Try
    End Sub
End Class
