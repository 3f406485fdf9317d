' Handles the sync and admin options of the main form, prints the current invoice and moves
' company records between the local database (strconnection) and the online one
' (connection_setting). Each sync check box follows one pattern: delete its account_usersettings
' row for the company, write it again when checked with ucn.Text as homepage, then start or cancel
' its BackgroundWorker. ucn.Text also tags rows in the internet column. Upload tags local 'update'
' rows with it, bulk-copies them and marks them 'done'. Download appends it to the online row's
' tag list so that row is skipped next time. The admin menu items run only when subforpassword
' leaves password_panel hidden, and they truncate or overwrite whole tables for the company.
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Data.Common
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' After the password gate, this empties the local payroll_accountchart_accountid table,
    ''' whatever the menu label says.
    ''' </summary>
    Private Sub DeleteAllInventoryOnThisPCToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteAllInventoryOnThisPCToolStripMenuItem.Click
        ' A password_panel still visible after subforpassword counts as a refusal, and the handler
        ' returns before opening any connection.
        subforpassword()
        If password_panel.Visible = True Then
            Exit Sub
        End If
        ' Every exception is swallowed, including a failed open or truncate, so the user then sees
        ' neither "done" nor an error.
        Try
            Dim co3 As SqlConnection = New SqlConnection(strconnection)
            Dim ee As String
            Dim ep As SqlCommand
            co3.Open()
            ' TRUNCATE takes no WHERE, so rows of every company in this local table go, not only
            ' those of varcompanyxid2.
            ee = "truncate table payroll_accountchart_accountid "
            ep = New SqlCommand(ee, co3)
            ep.ExecuteNonQuery()
            ep.CommandTimeout = 0
            co3.Dispose()
            MsgBox("done")
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds arcadia_acct_invoice1 from arcadia_acct_invoice3 for the current invoiceno, writes
    ''' the client's summed balance into cal2 and prints one copy of pos_invoice_main_80. If any
    ''' step before invoiceno is cleared throws, invoiceno stays set and the next call redoes the
    ''' whole build.
    ''' </summary>
    Sub forprinting()
        Try
            ' In VB a Nothing string compares equal to "", so an unset invoiceno also leaves here
            ' without touching the database.
            If invoiceno = "" Then
                Exit Sub
            End If


            Dim co2 As SqlConnection
            Dim sql4 As String
            Dim sql5 As SqlCommand
            Dim dr4 As SqlDataReader
            ' Starts at 0 and only grows by the balances read below. With no matching rows it
            ' stays 0 and cal2 becomes "0".
            Dim cco_credit As Double


            co2 = New SqlConnection(strconnection)
            co2.Open()
            ' Sums over the rows with item '1' for this company and the client code held in
            ' companyxgroup. For example, two such rows with balances 150 and 250 give cco_credit
            ' = 400.
            sql4 = "select * from arcadia_acct_invoice3 where companyxid =@companyxid and item ='1' and clientcode = @clientcode "
            sql5 = New SqlCommand(sql4, co2)
            sql5.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            sql5.Parameters.AddWithValue("@clientcode", If(companyxgroup, ""))
            dr4 = sql5.ExecuteReader
            sql5.CommandTimeout = 0
            While dr4.Read
                ' dr4("balance") is an Object added late-bound to a Double. A DBNull balance
                ' throws here, and the outer Catch abandons the print with nothing deleted yet.
                cco_credit = cco_credit + dr4("balance")
            End While
            co2.Close()

            'now insert invoice
            Dim dr3 As SqlDataReader
            Dim sql3 As String
            Dim sql2 As SqlCommand
            Dim co3 As New SqlConnection(strconnection)
            co3.Open()
            ' No WHERE clause, so every row of arcadia_acct_invoice1 goes, for any company or
            ' invoice. After the insert below, the table holds only this invoice's rows.
            sql3 = "delete from Arcadia_acct_invoice1 "
            sql2 = New SqlCommand(sql3, co3)
            sql2.ExecuteNonQuery()
            co3.Close()

            Dim co As SqlConnection
            Dim sql As String
            Dim sql1 As SqlCommand
            co = New SqlConnection(strconnection)
            co.Open()
            ' Columns map by position: cal1 gets balance cast to money, cal2 gets nationality cast
            ' to money, mainsn gets sn and picture gets totalpaid. Every line of the invoice
            ' number for this company is copied.
            sql = "insert into arcadia_acct_invoice1 (ddate,cal1,cal2,total_qty,companyxid,companyx,companyxgroup,inventory,mainsn2,mainsn,contactperson,incomedescription,description2,otherinvoicenumber,incomeaccount,account_type,account_description,account_no,balance,expatriates,subfileno,last_item,last_title,last_dgroup,clientcode,users,dgroup,title,type2,item,unitqty,description,unitprice,tax,incometype,groupname,amount,end_sales,officer,subtotal,totalvat,totalpayable,amountinwords,invoicenote,previousbalance,invoiceno,companyname,companyaddress,clientname,clientaddress,unittotal,vat,type,picture,othernote,tin,bankinfo) select ddate,CAST(balance AS money),CAST(nationality AS money),total_qty,companyxid,companyx,companyxgroup,inventory,mainsn2,sn,contactperson,incomedescription,description2,otherinvoicenumber,incomeaccount,account_type,account_description,account_no,balance,expatriates,subfileno,last_item,last_title,last_dgroup,clientcode,users,dgroup,title,type2,item,unitqty,description,unitprice,tax,incometype,groupname,amount,end_sales,officer,subtotal,totalvat,totalpayable,amountinwords,invoicenote,previousbalance,invoiceno,companyname,companyaddress,clientname,clientaddress,unittotal,vat,type,totalpaid,othernote,tin,bankinfo from arcadia_acct_invoice3 where companyxid =@companyxid and invoiceno =@invoiceno"
            sql1 = New SqlCommand(sql, co)
            sql1.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            sql1.Parameters.AddWithValue("@invoiceno", If(invoiceno, ""))
            ' ExecuteReader still runs the INSERT. The returned reader is never read and goes away
            ' when co is closed.
            dr3 = sql1.ExecuteReader
            sql1.CommandTimeout = 0
            co.Close()


            Dim co7 As SqlConnection = New SqlConnection(strconnection)
            Dim ee2 As String
            Dim ep2 As SqlCommand
            co7.Open()
            ' Overwrites cal2 on every arcadia_acct_invoice1 row of the company, replacing the
            ' nationality value copied in above. With the 150 + 250 example each row's cal2
            ' becomes "400".
            ee2 = "update arcadia_acct_invoice1  set cal2 =@cal2 where companyxid =@companyxid"
            ep2 = New SqlCommand(ee2, co7)
            ep2.Parameters.AddWithValue("@cal2", CStr(cco_credit))
            ep2.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            ep2.ExecuteNonQuery()
            ep2.CommandTimeout = 0
            co7.Close()


            ' Cleared before the report is built, so a printing failure does not cause a reprint
            ' on the next call; that needs invoiceno to be set again.
            invoiceno = ""
            crpt2 = New pos_invoice_main_80
            ' Each table in the report gets the same fixed database and server, with user and
            ' password read from the settings store, before printing.
            For Each mytable In crpt2.Database.Tables
                mylogin = mytable.LogOnInfo
                mylogin.ConnectionInfo.DatabaseName = "tellerio_accounting"
                mylogin.ConnectionInfo.ServerName = "server2"
                mylogin.ConnectionInfo.Password = setting("report_password")
                mylogin.ConnectionInfo.UserID = setting("report_user")
                mytable.ApplyLogOnInfo(mylogin)
            Next
            ' One copy, collated. Start and end page 0 print the whole report.
            crpt2.PrintToPrinter(1, True, 0, 0)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Puts the menu item back to enabled, black and its normal label once the background delete
    ''' finishes.
    ''' </summary>
    Private Sub delete_inventory_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        DeleteAllInventoryOnThisPCToolStripMenuItem.Enabled = True
        DeleteAllInventoryOnThisPCToolStripMenuItem.ForeColor = Color.Black
        DeleteAllInventoryOnThisPCToolStripMenuItem.Text = "Delete all inventory on this PC"
    End Sub
    ''' <summary>
    ''' Only hides the set_file panel. Two menu items below show it.
    ''' </summary>
    Private Sub Button6_Click_3(sender As Object, e As EventArgs) Handles Button6.Click
        set_file.Visible = False
    End Sub
    ''' <summary>
    ''' Shows set_file, the same as ShowSetFileToolStripMenuItem further down.
    ''' </summary>
    Private Sub SetFileControlToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SetFileControlToolStripMenuItem.Click
        set_file.Visible = True
    End Sub
    ''' <summary>
    ''' The same pattern as save_sync_box, written out in place for the location
    ''' 'upload_all_records_check_box' and the worker upload_inventory_new.
    ''' </summary>
    Private Sub check_upload_inventory_CheckedChanged(sender As Object, e As EventArgs) Handles check_upload_inventory.CheckedChanged
        Try
            ' The property is Shared, so turning it off stops the cross-thread check for every
            ' control in the process. That lets the workers read controls such as ucn from their
            ' threads.
            Control.CheckForIllegalCrossThreadCalls = False
            If check_upload_inventory.Checked = False Then
                ' CancelAsync only sets CancellationPending. The worker stops only if its DoWork
                ' checks that flag. If the worker does not support cancellation, the call throws,
                ' and the outer Catch then skips the settings delete below.
                upload_inventory_new.CancelAsync()
                Dim co3 As SqlConnection = New SqlConnection(strconnection)
                Dim ee As String
                Dim ep As SqlCommand
                co3.Open()
                ee = "delete from account_usersettings where companyxid =@companyxid and location ='upload_all_records_check_box' "
                ep = New SqlCommand(ee, co3)
                ep.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                ep.ExecuteNonQuery()
                ep.CommandTimeout = 0
                co3.Dispose()
            Else

                ' Its own Try, so a database failure here is swallowed and the worker below still
                ' starts without a saved setting.
                Try
                    Dim cou3 As SqlConnection = New SqlConnection(strconnection)
                    Dim eeu As String
                    Dim epu As SqlCommand
                    cou3.Open()
                    ' Delete and then insert, so one settings row per company and location remains
                    ' however often the box is toggled.
                    eeu = "delete from account_usersettings where companyxid =@companyxid and location ='upload_all_records_check_box' "
                    epu = New SqlCommand(eeu, cou3)
                    epu.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                    epu.ExecuteNonQuery()
                    epu.CommandTimeout = 0
                    cou3.Dispose()

                    Dim coo4 As SqlConnection = New SqlConnection(strconnection)
                    Dim ao4 As String
                    Dim lo4 As SqlCommand
                    Dim daf4 As SqlDataReader
                    coo4.Open()
                    ' homepage records ucn.Text, the machine tag that the sync code also writes
                    ' into internet columns.
                    ao4 = "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@homepage,'upload_all_records_check_box',@companyxid,@companyx,@companyxgroup)"
                    lo4 = New SqlCommand(ao4, coo4)
                    lo4.Parameters.AddWithValue("@homepage", ucn.Text)
                    lo4.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                    lo4.Parameters.AddWithValue("@companyx", If(companyx, ""))
                    lo4.Parameters.AddWithValue("@companyxgroup", If(companyxgroup, ""))
                    daf4 = lo4.ExecuteReader
                    lo4.CommandTimeout = 0
                    coo4.Dispose()
                    Beep()
                Catch ex As Exception
                End Try

                ' RunWorkerAsync throws InvalidOperationException on a running worker, so a start
                ' is requested only when the worker is idle.
                If upload_inventory_new.IsBusy Then
                Else
                    upload_inventory_new.RunWorkerAsync()
                End If


            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Unchecking does nothing here: there is no cancel and no settings row. Checking calls
    ''' RunWorkerAsync with no IsBusy test, so checking again while the upload runs throws, and the
    ''' Catch swallows it.
    ''' </summary>
    Private Sub Check_Ecommerce_CheckedChanged(sender As Object, e As EventArgs) Handles Check_Ecommerce.CheckedChanged
        Try
            Control.CheckForIllegalCrossThreadCalls = False

            If Check_Ecommerce.Checked = False Then
            Else
                Upload_ecommerce.RunWorkerAsync()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' There is no Handles clause. It starts bg_low_stock on both checking and unchecking, with no
    ''' IsBusy test and no Try.
    ''' </summary>
    Private Sub Check_glcodes_CheckedChanged(sender As Object, e As EventArgs)
        bg_low_stock.RunWorkerAsync()
    End Sub
    ''' <summary>
    ''' Saves the box under 'check_download_stock' and drives first_stock_download_bw. The extra Try
    ''' also catches what save_sync_box throws after its own Catch.
    ''' </summary>
    Private Sub check_download_stock_CheckedChanged(sender As Object, e As EventArgs) Handles check_download_stock.CheckedChanged
        Try
            Control.CheckForIllegalCrossThreadCalls = False
            save_sync_box(check_download_stock.Checked, "check_download_stock", first_stock_download_bw)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Location 'Check_upload_stock', worker first_stock_upload_bw.
    ''' </summary>
    Private Sub Check_upload_stock_CheckedChanged(sender As Object, e As EventArgs) Handles Check_upload_stock.CheckedChanged
        save_sync_box(Check_upload_stock.Checked, "Check_upload_stock", first_stock_upload_bw)
    End Sub
    ''' <summary>
    ''' Location 'Check_upload_sales', worker first_upload_sales_bw.
    ''' </summary>
    Private Sub Check_upload_sales_CheckedChanged(sender As Object, e As EventArgs) Handles Check_upload_sales.CheckedChanged
        save_sync_box(Check_upload_sales.Checked, "Check_upload_sales", first_upload_sales_bw)
    End Sub
    ''' <summary>
    ''' Location 'Check_download_sales', worker first_download_sales_bw.
    ''' </summary>
    Private Sub Check_download_sales_CheckedChanged(sender As Object, e As EventArgs) Handles Check_download_sales.CheckedChanged
        save_sync_box(Check_download_sales.Checked, "Check_download_sales", first_download_sales_bw)
    End Sub

    ''' <summary>
    ''' As the other option boxes: unchecked, the worker is asked to stop and the settings row goes;
    ''' checked, the row is written again under the location Form1_Load reads back and the worker
    ''' starts unless it is busy.
    ''' </summary>
    Private Sub save_sync_box(checked As Boolean, location As String, worker As System.ComponentModel.BackgroundWorker)
        Try
            ' Using closes the connection on every exit, including the early Exit Sub below and
            ' any exception.
            Using conn3 As New SqlConnection(strconnection)
                conn3.Open()
                Dim cmdstock3 As New SqlCommand("delete from account_usersettings where companyxid = @companyxid and location =@location ", conn3)
                ' Concatenating with "" turns a Nothing id into "", the same as the If(x, "") used
                ' elsewhere in this file.
                cmdstock3.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                cmdstock3.Parameters.AddWithValue("@location", location)
                cmdstock3.ExecuteNonQuery()
                ' The delete has already run, so an unchecked box leaves no row. Exit Sub also
                ' skips the worker start at the end.
                If checked = False Then
                    worker.CancelAsync()
                    Exit Sub
                End If
                Dim cmdstock32 As New SqlCommand("insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@homepage,@location,@companyxid,@companyx,@companyxgroup)", conn3)
                cmdstock32.Parameters.AddWithValue("@homepage", ucn.Text)
                cmdstock32.Parameters.AddWithValue("@location", location)
                cmdstock32.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                cmdstock32.Parameters.AddWithValue("@companyx", companyx & "")
                cmdstock32.Parameters.AddWithValue("@companyxgroup", companyxgroup & "")
                cmdstock32.ExecuteNonQuery()
            End Using
            ' The beep sounds only after both statements succeed.
            Beep()
        Catch ex As Exception

        End Try
        ' Outside the Try, so it runs even when the insert failed. The worker then starts with no
        ' saved setting.
        If worker.IsBusy = False Then
            worker.RunWorkerAsync()
        End If
    End Sub
    ''' <summary>
    ''' Each assignment that changes a box raises that box's own handler, which saves or deletes its
    ''' setting and starts or cancels its worker. Boxes already in the target state raise nothing.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked = True Then
            Check_upload_stock.Checked = True
            Check_upload_sales.Checked = True
            upload_company_info.Checked = True
            transactions.Checked = True
            check_upload_inventory.Checked = True
            check_download_stock.Checked = True
            Check_download_sales.Checked = True
            reversed_transaction_chk.Checked = True
            reverse_transaction.Checked = True
            chprice.Checked = True
            chprice2.Checked = True
        Else
            Check_upload_stock.Checked = False
            Check_upload_sales.Checked = False
            upload_company_info.Checked = False
            transactions.Checked = False
            check_upload_inventory.Checked = False
            check_download_stock.Checked = False
            Check_download_sales.Checked = False
            ' PrintSavedItems appears only in the clearing branch. Checking CheckBox1 leaves it as
            ' it is.
            PrintSavedItems.Checked = False
            reversed_transaction_chk.Checked = False
            reverse_transaction.Checked = False
            chprice.Checked = False
            chprice2.Checked = False

        End If
    End Sub
    ''' <summary>
    ''' Overwrites the internet column of every online payroll_accountchart_accountid row of the
    ''' company with except.Text. Any tag list built up there is replaced by that one value.
    ''' </summary>
    Private Sub DeleteOtherUpdatesExceptServerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteOtherUpdatesExceptServerToolStripMenuItem.Click
        Try
            subforpassword()
            If password_panel.Visible = True Then
                Exit Sub
            End If
            ' "Except?" counts as empty, the same as a blank box.
            If except.Text = "Except?" Then
                MsgBox("Input the computer on exemption")
                Exit Sub
            End If
            If except.Text = "" Then
                MsgBox("Input the computer on exemption")
                Exit Sub
            End If
            ' Uses the online database from connection_setting, not the local strconnection.
            Dim co5 As SqlConnection = New SqlConnection(connection_setting("SQL5109.site4now.net/db_example_pos"))
            Dim ee2 As String
            Dim ep2 As SqlCommand
            co5.Open()
            ee2 = "update payroll_accountchart_accountid set internet=@internet where companyxid =@companyxid "
            ep2 = New SqlCommand(ee2, co5)
            ep2.Parameters.AddWithValue("@internet", except.Text)
            ep2.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            ep2.ExecuteNonQuery()
            ep2.CommandTimeout = 0
            co5.Dispose()
        Catch ex As Exception
        End Try

        ' Outside the Try, so "DONE" also shows when the update threw. Only the early Exit Sub
        ' paths skip it.
        MsgBox("DONE")
    End Sub
    ''' <summary>
    ''' Sets internet on every online arcadia_acct_invoice3 row of the company to except.Text. It
    ''' has no Try, so a connection or SQL error escapes the click handler. Only an empty except is
    ''' refused; "Except?" is accepted.
    ''' </summary>
    Private Sub DeleteOtherSalesUpdatesExceptToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteOtherSalesUpdatesExceptToolStripMenuItem.Click
        subforpassword()
        If password_panel.Visible = True Then
            MsgBox("Please enter admin password")
            Exit Sub
        End If
        If except.Text = "" Then
            MsgBox("Input the computer on exemption")
            Exit Sub
        End If

        Dim co5 As SqlConnection = New SqlConnection(connection_setting("SQL5109.site4now.net/db_example_pos"))
        Dim ee2 As String
        Dim ep2 As SqlCommand
        co5.Open()
        ee2 = "update arcadia_acct_invoice3 set internet=@internet where companyxid =@companyxid "
        ep2 = New SqlCommand(ee2, co5)
        ep2.Parameters.AddWithValue("@internet", except.Text)
        ep2.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
        ep2.ExecuteNonQuery()
        ep2.CommandTimeout = 0
        co5.Dispose()
        MsgBox("DONE")
    End Sub
    ''' <summary>
    ''' The same overwrite of the internet column for the online arcadia_acct_invoice3_stock rows of
    ''' the company, also without a Try.
    ''' </summary>
    Private Sub DeleteOtherOnlineStocksUpdatesExceptToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteOtherOnlineStocksUpdatesExceptToolStripMenuItem.Click
        subforpassword()
        If password_panel.Visible = True Then
            MsgBox("Please enter admin password")
            Exit Sub
        End If
        If except.Text = "" Then
            MsgBox("Input the computer on exemption")
            Exit Sub
        End If

        Dim co5 As SqlConnection = New SqlConnection(connection_setting("SQL5109.site4now.net/db_example_pos"))
        Dim ee2 As String
        Dim ep2 As SqlCommand
        co5.Open()
        ee2 = "update arcadia_acct_invoice3_stock set internet=@internet where companyxid =@companyxid "
        ep2 = New SqlCommand(ee2, co5)
        ep2.Parameters.AddWithValue("@internet", except.Text)
        ep2.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
        ep2.ExecuteNonQuery()
        ep2.CommandTimeout = 0
        co5.Dispose()
        MsgBox("DONE")
    End Sub
    ''' <summary>
    ''' Empties the local arcadia_acct_invoice3_stock for all companies. A failure is not caught
    ''' here.
    ''' </summary>
    Private Sub DeleteAllStocksOnThePCToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteAllStocksOnThePCToolStripMenuItem.Click
        subforpassword()
        If password_panel.Visible = True Then
            MsgBox("Please enter admin password")
            Exit Sub
        End If
        Dim co3 As SqlConnection = New SqlConnection(strconnection)
        Dim ee As String
        Dim ep As SqlCommand
        co3.Open()
        ee = "truncate table  arcadia_acct_invoice3_stock"
        ep = New SqlCommand(ee, co3)
        ep.ExecuteNonQuery()
        ep.CommandTimeout = 0
        co3.Dispose()
        MsgBox("done")
    End Sub
    ''' <summary>
    ''' Needs an exact match with the master password setting, trailing spaces included. Setting
    ''' Checked back to False raises this handler again.
    ''' </summary>
    Private Sub new_records_CheckedChanged(sender As Object, e As EventArgs) Handles new_records.CheckedChanged
        ' Shown first, so it stays visible whenever the password does not match.
        password_panel.Visible = True
        If master_password.Text = setting("master_password") Then
            password_panel.Visible = False
        Else
            MsgBox("Please enter password")
            ' This raises the handler again. With a wrong password that second pass repeats the
            ' message, so the user sees it twice. The next assignment changes nothing and raises
            ' nothing.
            new_records.Checked = False
            Exit Sub
        End If

        ' Also runs when the box is being unchecked. With the right password but empty except, the
        ' reset re-enters, passes the password check and shows this message a second time.
        If except.Text = "" Then
            MsgBox("Input the computer on exemption")
            new_records.Checked = False
            Exit Sub
        End If

    End Sub
    Private Sub ShowSetFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShowSetFileToolStripMenuItem.Click
        set_file.Visible = True
    End Sub
    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Application.Exit()
    End Sub
    ''' <summary>
    ''' Calls upload_user_sub up to three times, putting varcompanyxid2, varcompanyxid3 and
    ''' varcompanyxid4 in turn into varcompanyxid2_user first. Empty or Nothing ids are skipped.
    ''' CancellationPending is never checked here.
    ''' </summary>
    Private Sub company_info_upload_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles company_info_upload.DoWork
        Try
            Control.CheckForIllegalCrossThreadCalls = False
            Dim ee As Integer
            For ee = 1 To 3
                If ee = 1 Then
                    varcompanyxid2_user = varcompanyxid2
                    If varcompanyxid2_user = "" Then
                    Else
                        upload_user_sub()
                    End If
                End If
                If ee = 2 Then
                    varcompanyxid2_user = varcompanyxid3
                    If varcompanyxid2_user = "" Then
                    Else
                        upload_user_sub()
                    End If
                End If
                If ee = 3 Then
                    varcompanyxid2_user = varcompanyxid4
                    If varcompanyxid2_user = "" Then
                    Else
                        upload_user_sub()
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Upload in three steps. The company's local rows marked 'update' are first tagged with
    ''' ucn.Text, then bulk-copied online, then marked 'done'.
    ''' </summary>
    Sub upload_company()

        Try
            Control.CheckForIllegalCrossThreadCalls = False

            ' Step one: tagging marks the exact set of rows that the select below picks up.
            Dim co3 As SqlConnection = New SqlConnection(strconnection)
            Dim ee As String
            Dim ep As SqlCommand
            co3.Open()
            ' Only this company's 'update' rows get the tag, as only they are copied below.
            ee = "update payroll_companyinfo2 set internet=@internet where companyxid =@companyxid and internet ='update' "
            ep = New SqlCommand(ee, co3)
            ep.Parameters.AddWithValue("@internet", ucn.Text)
            ep.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            ep.ExecuteNonQuery()
            ep.CommandTimeout = 0
            co3.Dispose()


            Dim co4 As SqlConnection = New SqlConnection(strconnection)
            Dim dr4 As SqlDataReader
            Dim sql4 As String
            Dim sql1 As SqlCommand
            co4.Open()
            ' Reads only the rows just tagged with ucn.Text. Rows tagged on an earlier failed run
            ' carry the same tag and are sent again.
            sql4 = "SELECT  * FROM payroll_companyinfo2 where companyxid =@companyxid and (internet =@internet)"
            sql1 = New SqlCommand(sql4, co4)
            sql1.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            sql1.Parameters.AddWithValue("@internet", ucn.Text)
            ' Has no ColumnMappings, so SqlBulkCopy maps columns by position, and the local and
            ' online payroll_companyinfo2 need matching column order and types.
            Dim co5 As New SqlConnection(connection_setting("SQL5109.site4now.net/db_example_pos"))
            co5.Open()
            Using adapter As New SqlClient.SqlBulkCopy(co5)
                adapter.DestinationTableName = "payroll_companyinfo2"
                dr4 = sql1.ExecuteReader
                ' 0 means one batch, which the server keeps whole or not at all, so a failed copy
                ' leaves nothing online to duplicate.
                adapter.BatchSize = 0
                adapter.WriteToServer(dr4)
                dr4.Close()
                co5.Close()
            End Using
            ' Closed after the copy, since the reader needed co4 open while WriteToServer streamed
            ' it.
            co4.Close()


            Dim ee2 As String
            Dim ep2 As SqlCommand
            Dim co15 As SqlConnection = New SqlConnection(strconnection)
            co15.Open()
            ' Only reached after WriteToServer succeeds. If the copy throws, the rows keep the
            ' ucn.Text tag for the next run. Only the company's rows, the ones copied, are marked.
            ee2 = "update payroll_companyinfo2 set internet='" & "done" & "' where companyxid =@companyxid and internet =@internet "
            ep2 = New SqlCommand(ee2, co15)
            ep2.Parameters.AddWithValue("@internet", ucn.Text)
            ep2.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            ep2.ExecuteNonQuery()
            ep2.CommandTimeout = 0
            co15.Dispose()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Pulls one online company-info row that this machine has not yet taken, stores it locally
    ''' marked 'done' and appends ucn.Text to the online row's tag list. It then checks
    ''' payroll_companyinfo online for this tag and password to decide the state of the local
    ''' payroll_companyinfo rows.
    ''' </summary>
    Sub download_company()
        Try
            Control.CheckForIllegalCrossThreadCalls = False

            Dim co4 As SqlConnection = New SqlConnection(connection_setting("SQL5109.site4now.net/db_example_pos"))
            Dim dr4 As SqlDataReader
            Dim sql4 As String
            Dim sql5 As SqlCommand
            co4.Open()
            ' Spaces on both sides make only whole tags match. If internet is "PC1 PC2" and ucn is
            ' "PC2", the pattern "% PC2 %" matches and the row is skipped. For ucn "PC" it does
            ' not match and the row is taken. ' ' + NULL gives NULL, so the IS NULL branch takes
            ' untagged rows. An empty ucn takes only those.
            sql4 = "SELECT  * FROM payroll_companyinfo2 where companyxid =@companyxid " _
                & " and  ((' ' + internet + ' ' NOT LIKE '% ' + @ucn + ' %' AND @ucn <> '') OR internet IS NULL)"
            sql5 = New SqlCommand(sql4, co4)
            sql5.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            sql5.Parameters.AddWithValue("@ucn", ucn.Text)
            dr4 = sql5.ExecuteReader
            ' If, not While: one row per run. Any others wait for later calls.
            If dr4.Read Then
                ' Assigning a DBNull column to a String throws InvalidCastException. The Catch
                ' then skips the insert and the tag update, so the same row comes back on the next
                ' run.
                varcompanyxid2 = dr4("companyxid")
                forpsn = dr4("sn")
                Dim vcompanyx As String = dr4("companyx")
                Dim vcompanyxgroup As String = dr4("companyxgroup")
                Varcompanyname = dr4("companyname")
                address = dr4("address")
                phone = dr4("phone")
                email = dr4("email")
                type = dr4("type")
                password.Text = dr4("password")
                filelocation = dr4("filelocation")
                service_description = dr4("service_description")
                company_website = dr4("company_website")
                thanks_note = dr4("thanks_note")
                pinternet = dr4("internet")

                Dim cou3 As SqlConnection = New SqlConnection(strconnection)
                Dim dar As SqlDataReader
                Dim eeu As String
                Dim epu As SqlCommand
                cou3.Open()
                ' Inserted as 'done', so upload_company, which selects only 'update' rows, does
                ' not send it back online.
                eeu = "insert into payroll_companyinfo2 (companyxid,companyx,companyxgroup,companyname,address,phone,email,type,password,filelocation,service_description,company_website,thanks_note,internet) values (@companyxid,@companyx,@companyxgroup,@companyname,@address,@phone,@email,@type,@password,@filelocation,@service_description,@company_website,@thanks_note,'done')"
                epu = New SqlCommand(eeu, cou3)
                epu.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                epu.Parameters.AddWithValue("@companyx", If(vcompanyx, ""))
                epu.Parameters.AddWithValue("@companyxgroup", If(vcompanyxgroup, ""))
                epu.Parameters.AddWithValue("@companyname", If(Varcompanyname, ""))
                epu.Parameters.AddWithValue("@address", If(address, ""))
                epu.Parameters.AddWithValue("@phone", If(phone, ""))
                epu.Parameters.AddWithValue("@email", If(email, ""))
                epu.Parameters.AddWithValue("@type", If(type, ""))
                epu.Parameters.AddWithValue("@password", password.Text)
                epu.Parameters.AddWithValue("@filelocation", If(filelocation, ""))
                epu.Parameters.AddWithValue("@service_description", If(service_description, ""))
                epu.Parameters.AddWithValue("@company_website", If(company_website, ""))
                epu.Parameters.AddWithValue("@thanks_note", If(thanks_note, ""))
                dar = epu.ExecuteReader
                epu.CommandTimeout = 0
                cou3.Dispose()

                Dim co3 As SqlConnection = New SqlConnection(connection_setting("SQL5109.site4now.net/db_example_pos"))
                Dim ee As String
                Dim ep As SqlCommand
                co3.Open()
                ee = "update payroll_companyinfo2 set internet=@internet where sn =@sn "
                ep = New SqlCommand(ee, co3)
                ' Appends this machine's tag. For example, internet "PC1" becomes "PC1 PC2", so
                ' the filter above skips this row for PC2 from now on.
                ep.Parameters.AddWithValue("@internet", pinternet & " " & ucn.Text)
                ep.Parameters.AddWithValue("@sn", If(forpsn, ""))
                ep.ExecuteNonQuery()
                ep.CommandTimeout = 0
                co3.Dispose()


                ' A second Dispose on a SqlConnection has no further effect.
                co3.Dispose()
            End If

            ' co4 stays open through the local insert and the online update, because the reader
            ' was on it.
            co4.Close()


            Dim co As SqlConnection = New SqlConnection(connection_setting("SQL5109.site4now.net/db_example_pos"))
            co.Open()
            Dim dr As SqlDataReader
            Dim sql As String
            Dim sql1 As SqlCommand
            ' Asks whether the online payroll_companyinfo holds a row for this company tagged with
            ' ucn.Text whose password equals CStr(x).
            sql = "SELECT * FROM payroll_companyinfo where companyxid =@companyxid and internet =@internet and password = @password"
            sql1 = New SqlCommand(sql, co)
            sql1.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            sql1.Parameters.AddWithValue("@internet", ucn.Text)
            sql1.Parameters.AddWithValue("@password", If(CStr(x), ""))
            dr = sql1.ExecuteReader
            If dr.Read Then


                Dim co7 As SqlConnection = New SqlConnection(strconnection)
                Dim ee2 As String
                Dim ep2 As SqlCommand
                co7.Open()
                ' With no companyxid filter, local rows of any company with this tag are marked
                ' 'done'.
                ee2 = "update payroll_companyinfo set internet='" & "done" & "' where internet =@internet "
                ep2 = New SqlCommand(ee2, co7)
                ep2.Parameters.AddWithValue("@internet", ucn.Text)
                ep2.ExecuteNonQuery()
                ep2.CommandTimeout = 0
                co7.Dispose()


                Dim coune As SqlConnection = New SqlConnection(connection_setting("SQL5109.site4now.net/db_example_pos"))
                Dim eeune As String
                Dim epune As SqlCommand
                coune.Open()
                ' Uses companyxid and Varcompanyname, not varcompanyxid2. If Varcompanyname was
                ' never filled, .Trim throws, the Catch ends the method and that online delete
                ' does not happen.
                eeune = "DELETE FROM payroll_companyinfo where companyxid =@companyxid and companyname =@companyname and password != @password "
                epune = New SqlCommand(eeune, coune)
                epune.Parameters.AddWithValue("@companyxid", companyxid.Trim)
                epune.Parameters.AddWithValue("@companyname", Varcompanyname.Trim)
                epune.Parameters.AddWithValue("@password", If(CStr(x), ""))
                epune.ExecuteNonQuery()
                epune.CommandTimeout = 0
                coune.Dispose()


            Else

                Dim co7 As SqlConnection = New SqlConnection(strconnection)
                Dim ee2 As String
                Dim ep2 As SqlCommand
                co7.Open()
                ' When no row matches, local rows tagged with ucn.Text go back to 'update', so the
                ' next upload_company run picks them up again.
                ee2 = "update payroll_companyinfo set internet='" & "update" & "' where internet =@internet "
                ep2 = New SqlCommand(ee2, co7)
                ep2.Parameters.AddWithValue("@internet", ucn.Text)
                ep2.ExecuteNonQuery()
                ep2.CommandTimeout = 0
                co7.Dispose()

            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The same settings pattern under 'upload_company_info', driving company_info_upload.
    ''' </summary>
    Private Sub upload_company_info_CheckedChanged(sender As Object, e As EventArgs) Handles upload_company_info.CheckedChanged
        Try
            Control.CheckForIllegalCrossThreadCalls = False
            If upload_company_info.Checked = False Then
                ' CancelAsync cannot stop company_info_upload early, since its DoWork never reads
                ' CancellationPending.
                company_info_upload.CancelAsync()
                Dim co3 As SqlConnection = New SqlConnection(strconnection)
                Dim ee As String
                Dim ep As SqlCommand
                co3.Open()
                ee = "delete from account_usersettings where companyxid =@companyxid and location ='upload_company_info' "
                ep = New SqlCommand(ee, co3)
                ep.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                ep.ExecuteNonQuery()
                ep.CommandTimeout = 0
                co3.Dispose()
            Else
                ' Set to "yes" only on checking. Nothing in this file resets it.
                forbackgroundcheck = "yes"

                Dim co3 As SqlConnection = New SqlConnection(strconnection)
                Dim ee As String
                Dim ep As SqlCommand
                co3.Open()
                ee = "delete from account_usersettings where companyxid =@companyxid and location ='upload_company_info' "
                ep = New SqlCommand(ee, co3)
                ep.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                ep.ExecuteNonQuery()
                ep.CommandTimeout = 0
                co3.Dispose()



                Dim co2 As SqlConnection = New SqlConnection(strconnection)
                Dim ao As String
                Dim lo As SqlCommand
                Dim daf As SqlDataReader
                co2.Open()
                ao = "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@homepage,'upload_company_info',@companyxid,@companyx,@companyxgroup)"
                lo = New SqlCommand(ao, co2)
                lo.Parameters.AddWithValue("@homepage", ucn.Text)
                lo.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                lo.Parameters.AddWithValue("@companyx", If(companyx, ""))
                lo.Parameters.AddWithValue("@companyxgroup", If(companyxgroup, ""))
                ' ExecuteReader still runs the INSERT. The reader is dropped when co2 is disposed.
                daf = lo.ExecuteReader
                lo.CommandTimeout = 0
                co2.Dispose()
                Beep()


                ' No IsBusy test, so checking again while the worker runs throws after the
                ' settings row was rewritten, and the Catch swallows it.
                company_info_upload.RunWorkerAsync()

            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
