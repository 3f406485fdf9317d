' Moves accounting rows between the local database (strconnection) and an online database (reached
' through connection_setting), and stages invoices for printing, driven by menu items, checkboxes
' and BackgroundWorker handlers on Form1. For printing, PrintSavedItems records a cloud_print
' setting and starts two workers; one of them runs main_print, which copies the next complete
' unprinted invoice for this terminal into the invoice1 staging table. Each transfer follows a
' claim, copy, mark pattern: rows are tagged with the terminal code in ucn.Text, bulk-copied to
' the other database, then marked 'done' or 'downloaded'. State passes between calls through form
' fields, chiefly ucn.Text, varcompanyxid2, varcompanyxid2_upload_transaction, forloopthrough,
' forcount1/forcount2 and forglobalucn. Cross-thread checks are switched off so that worker
' threads can read controls. The worker handlers and transfer routines catch and drop every
' exception, while the three menu handlers let exceptions propagate.
Imports System
Imports System.Security
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click
        ' The action goes ahead only if password_panel is hidden once subforpassword returns.
        ' While the panel is visible, the user is told to enter the admin password and the
        ' database is left unchanged.
        subforpassword()

        If password_panel.Visible = True Then
            MsgBox("Please enter admin password")
            Exit Sub
        End If

        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim sql As String

        cnn = New SqlConnection(strconnection)
        cnn.Open()

        ' TRUNCATE empties account_usersettings for every company, not just the current one. This
        ' includes the cloud_print rows that PrintSavedItems writes for each company.
        sql = "truncate table account_usersettings "
        cmd = New SqlCommand(sql, cnn)
        cmd.ExecuteNonQuery()
        cmd.CommandTimeout = 0

        cnn.Dispose()
        MsgBox("done")
    End Sub
    Private Sub ToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem2.Click
        subforpassword()
        If password_panel.Visible = True Then
            MsgBox("Please enter admin password")
            Exit Sub
        End If

        ' Opens the online database rather than the local strconnection one, so the flag is set on
        ' the server copy of the company row.
        Dim cnn As New SqlConnection(connection_setting("db.example/app_db"))
        cnn.Open()

        ' Sets the company's online row to the 'update' marker. If varcompanyxid2 is Nothing, the
        ' parameter becomes an empty string and only rows with an empty companyxid match.
        Dim sql As String = "update payroll_companyinfo set internet='update' where companyxid =@companyxid "
        Dim cmd As New SqlCommand(sql, cnn)
        cmd.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))

        cmd.ExecuteNonQuery()
        cmd.CommandTimeout = 0
        cnn.Dispose()

        MsgBox("Done")
    End Sub

    Private Sub ToolStripMenuItem3_Click_1(sender As Object, e As EventArgs) Handles ToolStripMenuItem3.Click
        subforpassword()
        If password_panel.Visible = True Then
            MsgBox("Please enter admin password")
            Exit Sub
        End If

        Dim cnn As New SqlConnection(connection_setting("db.example/app_db"))
        cnn.Open()

        ' Same pattern as the company-info handler above, but on the online Password table: every
        ' row for the company gets internet='update'.
        Dim sql As String = "update Password set internet='update' where companyxid =@companyxid "
        Dim cmd As New SqlCommand(sql, cnn)
        cmd.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))

        cmd.ExecuteNonQuery()
        cmd.CommandTimeout = 0
        cnn.Dispose()

        MsgBox("Done")
    End Sub
    Private Sub company_info_upload_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles company_info_upload.RunWorkerCompleted
        Try
            ' Restarting from its own completion keeps company_info_upload running in a continuous
            ' loop while upload_company_info is ticked. Any exception from the restart is swallowed.
            If upload_company_info.Checked Then company_info_upload.RunWorkerAsync()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CheckBox3_CheckedChanged(sender As Object, e As EventArgs) Handles btn_user_upload.CheckedChanged
        Try
            ' CheckForIllegalCrossThreadCalls is shared by all controls, so this turns off the
            ' cross-thread check for the whole application, not only for this form.
            CheckForIllegalCrossThreadCalls = False
            ' Unchecking only stops Upload_user from being started again here; a run already in
            ' progress is not cancelled. If the worker is still busy when the box is ticked,
            ' RunWorkerAsync throws InvalidOperationException, and the Catch drops it.
            If btn_user_upload.Checked = False Then

            Else
                Upload_user.RunWorkerAsync()
            End If
        Catch ex As Exception

        End Try


    End Sub

    Private Sub PrintSavedItems_CheckedChanged(sender As Object, e As EventArgs) Handles PrintSavedItems.CheckedChanged
        Try
            Dim cmd As SqlCommand
            Dim myreader As SqlDataReader
            Dim sql As String

            If PrintSavedItems.Checked = True Then

                ' CancelAsync only sets CancellationPending, so a worker that is running stays
                ' busy until its DoWork returns. The IsBusy checks further down then skip
                ' restarting it.
                printsave_backgroundworker.CancelAsync()
                printsave_reprint_backgroundworker.CancelAsync()


                Dim cnn As SqlConnection
                cnn = New SqlConnection(strconnection)
                cnn.Open()

                ' Deleting first means each checked toggle replaces the company's cloud_print row
                ' instead of adding another one beside it.
                sql = "delete from account_usersettings where companyxid =@companyxid and location ='cloud_print' "
                cmd = New SqlCommand(sql, cnn)
                cmd.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cmd.ExecuteNonQuery()
                cmd.CommandTimeout = 0
                cnn.Dispose()



                Dim cnn2 As SqlConnection
                cnn2 = New SqlConnection(strconnection)
                cnn2.Open()

                ' homepage stores this terminal's ucn code, so the cloud_print setting names the
                ' terminal that last ticked the box. The location value is fixed as 'cloud_print'.
                sql = "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@homepage,'cloud_print',@companyxid,@companyx,@companyxgroup)"
                cmd = New SqlCommand(sql, cnn2)
                cmd.Parameters.AddWithValue("@homepage", ucn.Text)
                cmd.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cmd.Parameters.AddWithValue("@companyx", If(companyx, ""))
                cmd.Parameters.AddWithValue("@companyxgroup", If(companyxgroup, ""))
                myreader = cmd.ExecuteReader()
                cmd.CommandTimeout = 0
                cnn2.Dispose()

                Beep()
            Else
                ' Unchecking only removes the company's cloud_print row. Execution still reaches
                ' the code below, so both print workers are started in either state.
                Dim cnn As SqlConnection
                cnn = New SqlConnection(strconnection)
                cnn.Open()

                sql = "delete from account_usersettings where companyxid =@companyxid and location ='cloud_print' "
                cmd = New SqlCommand(sql, cnn)
                cmd.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cmd.ExecuteNonQuery()
                cmd.CommandTimeout = 0
                cnn.Dispose()

            End If
            ' Each worker is started only when idle; calling RunWorkerAsync on a busy worker would
            ' throw and leave the Catch with the second worker never started.
            If printsave_backgroundworker.IsBusy Then

            Else
                printsave_backgroundworker.RunWorkerAsync()
            End If
            If printsave_reprint_backgroundworker.IsBusy Then

            Else
                printsave_reprint_backgroundworker.RunWorkerAsync()
            End If
        Catch ex As Exception

        End Try


    End Sub
    Private Sub printsave_backgroundworker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles printsave_backgroundworker.DoWork
        Try
            ' Resetting the cursor to 0 makes every worker run scan the invoice headers again from
            ' the lowest sn. Recursive calls inside main_print move it forward from there.
            forloopthrough = 0
            main_print()
        Catch ex As Exception

        End Try

    End Sub
    Private Sub printsave_reprint_backgroundworker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles printsave_reprint_backgroundworker.DoWork
        Try
            ' main_print_reprint runs on the second worker's thread, alongside main_print on the
            ' first.
            main_print_reprint()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub printsave_backgroundworker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles printsave_backgroundworker.RunWorkerCompleted
        Try
            ' main_print_end runs once main_print has returned on the worker, including after an
            ' early exit caused by a caught exception.
            main_print_end()
        Catch ex As Exception

        End Try

    End Sub
    Private Sub printsave_reprint_backgroundworker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles printsave_reprint_backgroundworker.RunWorkerCompleted
        Try
            ' Completion counterpart for the reprint worker; any exception from
            ' main_print_end_reprint is dropped.
            main_print_end_reprint()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Stages one complete, not-yet-printed invoice for this terminal into arcadia_acct_invoice1,
    ''' scanning headers upward by sn from forloopthrough.
    ''' </summary>
    Sub main_print()
        ' Every database step opens its own connection, and most of them run while cnn2 and its
        ' open reader are still held. On the skip path, cnn2 is closed before the nested call.
        Try
            CheckForIllegalCrossThreadCalls = False
            ' Set before the search so that, when no header qualifies, varinvoiceno holds "Done"
            ' rather than the invoice number from an earlier run.
            varinvoiceno = "Done"

            '-------------------------Get Data in Client-------------------------------------------------------
            Dim cnn2 As SqlConnection
            cnn2 = New SqlConnection(strconnection)
            cnn2.Open()
            Dim sql As String
            Dim cmd2 As SqlCommand
            Dim myreader2 As SqlDataReader

            ' Takes the lowest-sn header line (item '1') above the cursor that is still 'Not
            ' Printed' and whose printer text contains ucn as a substring. ucn "T1" therefore also
            ' matches printer "T12", and an empty ucn matches every printer.
            sql = "select * from arcadia_acct_invoice3 where sn >@sn and companyxid =@companyxid AND item ='1' AND printer_status ='Not Printed' AND printer Like '%' + @ucn + '%' order by sn asc"
            cmd2 = New SqlCommand(sql, cnn2)
            cmd2.Parameters.AddWithValue("@sn", CStr(forloopthrough))
            cmd2.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            cmd2.Parameters.AddWithValue("@ucn", ucn.Text)
            myreader2 = cmd2.ExecuteReader()
            cmd2.CommandTimeout = 0
            If myreader2.Read Then
                varinvoiceno = myreader2.Item("invoiceno")
                ' The cursor moves to this header's sn, so any later search, nested or from the
                ' worker, starts above it.
                forloopthrough = myreader2.Item("sn")
                If IsDBNull(myreader2.Item("last_dgroup")) = True Then

                Else
                    ' When last_dgroup is NULL or empty, forcount1 is not assigned and keeps the
                    ' value from an earlier header or an earlier run. The comparison below then
                    ' uses that stale value.
                    Dim x As String = myreader2.Item("last_dgroup")
                    If x = "" Then

                    Else
                        forcount1 = myreader2.Item("last_dgroup")

                    End If

                End If
                Dim cnn4 As SqlConnection
                cnn4 = New SqlConnection(strconnection)
                cnn4.Open()
                Dim cmd4 As SqlCommand
                Dim myreader4 As SqlDataReader
                Dim sql4 As String
                ' Counts every not-printed line of the invoice, with no filter on item or printer.
                ' COUNT always returns one row, so the reader's Read succeeds even when nothing
                ' matches and forcount2 becomes 0.
                sql4 = "select count(sn) as counter from arcadia_acct_invoice3 where companyxid =@companyxid AND printer_status ='Not Printed' AND invoiceno =@invoiceno "
                cmd4 = New SqlCommand(sql4, cnn4)
                cmd4.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cmd4.Parameters.AddWithValue("@invoiceno", If(varinvoiceno, ""))
                myreader4 = cmd4.ExecuteReader()
                If myreader4.Read Then
                    If IsDBNull(myreader4.Item("counter")) = True Then

                    Else
                        forcount2 = myreader4.Item("counter")
                    End If

                End If
                cnn4.Close()
                ' The last_dgroup value from the header is compared with the count of this
                ' invoice's not-printed lines. The invoice is staged only when the two match.
                ' Otherwise the cursor moves past it and the search runs again. For example, a
                ' header at sn 40 with last_dgroup 3 and 2 lines counted gives forloopthrough 41,
                ' so the next query starts above sn 41. Each skipped invoice adds one nested call,
                ' after this call's connection is closed.
                If forcount1 = forcount2 Then

                Else
                    forloopthrough = forloopthrough + forcount2 - 1
                    cnn2.Close()
                    main_print()
                    Exit Sub
                End If


                Dim cnn22 As SqlConnection
                cnn22 = New SqlConnection(strconnection)
                cnn22.Open()
                Dim sql22 As String
                ' Clears the staging table for all companies, so it never holds more than the one
                ' invoice copied next.
                sql22 = "delete from Arcadia_acct_invoice1 "
                Dim cmd22 As SqlCommand
                cmd22 = New SqlCommand(sql22, cnn22)
                cmd22.ExecuteNonQuery()
                cnn22.Close()




                Dim cnn3 As SqlConnection
                cnn3 = New SqlConnection(strconnection)
                cnn3.Open()
                Dim cmd3 As SqlCommand
                Dim myreader3 As SqlDataReader
                Dim sql3 As String

                ' Columns pair by position between the two lists. balance and nationality are cast
                ' to money into cal1 and cal2, the source sn lands in mainsn, and totalpaid lands
                ' in picture. Only lines whose printer text contains ucn are copied, even though
                ' the completeness check above counted lines for every printer.
                sql3 = "insert into arcadia_acct_invoice1 (cal1,cal2,total_qty,companyxid,companyx,companyxgroup,inventory,mainsn2,mainsn,contactperson,incomedescription,description2,otherinvoicenumber,incomeaccount,account_type,account_description,account_no,balance,expatriates,subfileno,last_item,last_title,last_dgroup,clientcode,users,dgroup,title,type2,item,unitqty,description,unitprice,tax,incometype,groupname,amount,end_sales,officer,subtotal,totalvat,totalpayable,amountinwords,invoicenote,previousbalance,invoiceno,companyname,companyaddress,clientname,clientaddress,unittotal,vat,type,picture,othernote,tin,bankinfo) select CAST(balance AS money),CAST(nationality AS money),total_qty,companyxid,companyx,companyxgroup,inventory,mainsn2,sn,contactperson,incomedescription,description2,otherinvoicenumber,incomeaccount,account_type,account_description,account_no,balance,expatriates,subfileno,last_item,last_title,last_dgroup,clientcode,users,dgroup,title,type2,item,unitqty,description,unitprice,tax,incometype,groupname,amount,end_sales,officer,subtotal,totalvat,totalpayable,amountinwords,invoicenote,previousbalance,invoiceno,companyname,companyaddress,clientname,clientaddress,unittotal,vat,type,totalpaid,othernote,tin,bankinfo from arcadia_acct_invoice3 where companyxid =@companyxid and invoiceno =@invoiceno and printer_status ='Not Printed' and printer Like '%' + @ucn + '%'  "
                cmd3 = New SqlCommand(sql3, cnn3)
                cmd3.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cmd3.Parameters.AddWithValue("@invoiceno", If(varinvoiceno, ""))
                cmd3.Parameters.AddWithValue("@ucn", ucn.Text)
                myreader3 = cmd3.ExecuteReader()
                cmd3.CommandTimeout = 0
                cnn3.Close()


                Dim cnn8 As SqlConnection
                cnn8 = New SqlConnection(strconnection)
                cnn8.Open()
                Dim cmd8 As SqlCommand
                Dim sql8 As String
                sql8 = "update arcadia_acct_invoice1 " &
                    " set    company_telephone =@company_telephone,companyaddress =@companyaddress,companyname =@companyname,cal2 ='" & 0 & "',officer =@officer where companyxid =@companyxid"
                cmd8 = New SqlCommand(sql8, cnn8)
                cmd8.Parameters.AddWithValue("@company_telephone", If(varphoneb, ""))
                cmd8.Parameters.AddWithValue("@companyaddress", If(varaddressb, ""))
                cmd8.Parameters.AddWithValue("@companyname", If(varcompanyxb, ""))
                cmd8.Parameters.AddWithValue("@officer", companyxid4.Text)
                cmd8.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cmd8.ExecuteNonQuery()
                cmd8.CommandTimeout = 0
                cnn8.Close()
                ' Clears invoiceno only; varinvoiceno still holds the staged number for whatever
                ' runs after main_print.
                invoiceno = ""
            Else
                ' When main_print runs inside printsave_backgroundworker's own DoWork, IsBusy is
                ' still true at this point, so the worker is started only when main_print was
                ' called from somewhere else.
                If printsave_backgroundworker.IsBusy Then

                Else
                    printsave_backgroundworker.RunWorkerAsync()
                End If
            End If
            cnn2.Close()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' One pass moves up to 100 newly flagged general-journal rows online. Rows are claimed by
    ''' writing ucn into internet, copied in bulk, then set to 'done'. It filters on
    ''' varcompanyxid2_upload_transaction, not on varcompanyxid2 as the other routines do.
    ''' </summary>
    Sub upload_transaction()
        Try
            CheckForIllegalCrossThreadCalls = False

            Dim cnn4 As SqlConnection
            cnn4 = New SqlConnection(strconnection)
            cnn4.Open()

            Dim sqlupdate As String
            ' TOP(100) with no ORDER BY claims whichever 100 eligible rows the server returns.
            ' Both the 'update' marker and a NULL internet count as waiting, so a company with 250
            ' waiting rows needs three passes.
            sqlupdate = "update top(100) account_generaljournal set internet=@ucn where companyxid =@companyxid and (internet ='update' or internet is null)"
            Dim cmdupdate As SqlCommand
            cmdupdate = New SqlCommand(sqlupdate, cnn4)
            cmdupdate.Parameters.AddWithValue("@ucn", ucn.Text)
            cmdupdate.Parameters.AddWithValue("@companyxid", If(varcompanyxid2_upload_transaction, ""))
            cmdupdate.ExecuteNonQuery()
            cmdupdate.CommandTimeout = 0

            cnn4.Dispose()

            Dim connote As SqlConnection
            connote = New SqlConnection(strconnection)
            connote.Open()


            Dim sqllookup_forrecount As String
            ' Selects every row still carrying ucn, not only the ones just claimed. Rows left by a
            ' run that failed before the 'done' update are sent again; the copy below is one batch,
            ' so a failed copy had left none of them online.
            sqllookup_forrecount = "SELECT  * FROM account_generaljournal where companyxid =@companyxid and  (internet =@ucn)"

            Dim cmdlookup1_forrecount As SqlCommand
            Dim myreader_forrecount As SqlDataReader
            cmdlookup1_forrecount = New SqlCommand(sqllookup_forrecount, connote)
            cmdlookup1_forrecount.Parameters.AddWithValue("@companyxid", If(varcompanyxid2_upload_transaction, ""))
            cmdlookup1_forrecount.Parameters.AddWithValue("@ucn", ucn.Text)


            '===================INSERT TO ONLINE===================================================================='===================INSERT TO ONLINE===================================================================='===================INSERT TO ONLINE===================================================================
            '===================INSERT TO ONLINE===================================================================='===================INSERT TO ONLINE===================================================================='===================INSERT TO ONLINE===================================================================
            '===================INSERT TO ONLINE===================================================================='===================INSERT TO ONLINE===================================================================='===================INSERT TO ONLINE===================================================================

            'EXPORT DATA TO ONLINE SERVER
            Dim conionline As New SqlConnection(connection_setting("db.example/app_db"))
            ' The source reader stays on the local connection (connote) while the bulk copy writes
            ' through this online connection, so both must be open at once.
            conionline.Open()

            ' Without column mappings, SqlBulkCopy pairs columns by ordinal, so the local and
            ' online tables must list their columns in the same order. All rows go in one batch,
            ' which the server keeps whole or not at all.
            Using bulkCopyonline As SqlBulkCopy = New SqlBulkCopy(conionline)
                bulkCopyonline.DestinationTableName = "account_generaljournal"
                ' The reader is opened only now, after the online connection is ready, and is read
                ' to its end by WriteToServer.
                myreader_forrecount = cmdlookup1_forrecount.ExecuteReader()
                bulkCopyonline.BatchSize = 0
                bulkCopyonline.WriteToServer(myreader_forrecount)
                myreader_forrecount.Close()

                ' Closing the connection inside the Using comes before the SqlBulkCopy is
                ' disposed; the copy has already finished at this point.
                conionline.Close()
            End Using
            ' Closing connote also releases the reader's connection, after the reader itself has
            ' been closed inside the Using.
            connote.Close()


            Dim connote_local As SqlConnection
            connote_local = New SqlConnection(strconnection)
            connote_local.Open()

            Dim sqlon24 As String
            ' Marks done the rows of the company that carry this ucn, the ones copied above. An
            ' exception earlier in the method skips it, and those rows stay claimed.
            sqlon24 = "update account_generaljournal set internet='done' where companyxid =@companyxid and internet =@ucn "
            Dim cmdon24 As SqlCommand
            cmdon24 = New SqlCommand(sqlon24, connote_local)
            cmdon24.Parameters.AddWithValue("@ucn", ucn.Text)
            cmdon24.Parameters.AddWithValue("@companyxid", If(varcompanyxid2_upload_transaction, ""))
            cmdon24.ExecuteNonQuery()
            cmdon24.CommandTimeout = 0

            connote_local.Dispose()


        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Downloads, from the online stock-deleted table, one batch of up to 200 rows this terminal
    ''' has not taken yet and bulk-copies them into the local table of the same name. It then marks
    ''' the online claim 'done' and the local copies 'downloaded'. Nothing happens unless
    ''' check_download_stock is ticked.
    ''' </summary>
    Sub download_deleted_stock()
        Try
            CheckForIllegalCrossThreadCalls = False

            If check_download_stock.Checked = True Then

                Dim con_online As New SqlConnection(connection_setting("db.example/app_db"))
                con_online.Open()
                Dim cmds As System.Data.SqlClient.SqlCommand
                Dim myreaders As System.Data.SqlClient.SqlDataReader
                ' Finds one online row this terminal has not yet taken, meaning ucn is not one of
                ' the space-separated words of its internet text. A code contained in another,
                ' such as T1 inside T12, does not count as present.
                Dim sqls As String = "SELECT  * FROM arcadia_acct_invoice3_stock_deleted where companyxid =@companyxid and  ((' ' + internet + ' ' NOT LIKE '% ' + @ucn + ' %' AND @ucn <> '') OR internet IS NULL)"
                cmds = New SqlCommand(sqls, con_online)
                cmds.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cmds.Parameters.AddWithValue("@ucn", ucn.Text)
                myreaders = cmds.ExecuteReader()
                ' Only the first matching row is used, and only for its internet value; the batch
                ' is whatever rows share that value.
                If myreaders.Read Then


                    ' A NULL internet becomes an empty string, so the claim below matches it
                    ' through isnull(internet,'').
                    forglobalucn = If(IsDBNull(myreaders("internet")), "", myreaders("internet"))
                    Using Connection3 As New SqlConnection(connection_setting("db.example/app_db"))
                        Connection3.Open()
                        ' Claims up to 200 online rows that share the internet value just read (a
                        ' NULL one counting as empty).
                        ' forload gets ucn, and ucn is appended after two spaces, so internet "T1"
                        ' becomes "T1  T2" for terminal T2. Other terminals still see these rows,
                        ' because their own code is not in the text.
                        Using command3 As New SqlCommand("update TOP(200) arcadia_acct_invoice3_stock_deleted set  forload=@ucn,internet=@newinternet where companyxid =@companyxid and isnull(internet,'')=@oldinternet", Connection3)
                            command3.Parameters.AddWithValue("@ucn", ucn.Text)
                            command3.Parameters.AddWithValue("@newinternet", forglobalucn & "  " & ucn.Text)
                            command3.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                            command3.Parameters.AddWithValue("@oldinternet", If(forglobalucn, ""))
                            command3.ExecuteNonQuery()
                            command3.CommandTimeout = 0
                            Connection3.Close()
                        End Using
                    End Using

                    Dim conionline As New SqlConnection(connection_setting("db.example/app_db"))
                    conionline.Open()

                    Dim cmd_claimed As SqlCommand
                    ' Reads back every online row whose forload equals ucn. Rows still carrying
                    ' ucn from a run that stopped before the 'done' update are copied again along
                    ' with the new ones.
                    Dim sql_claimed As String = "SELECT  * FROM arcadia_acct_invoice3_stock_deleted where companyxid =@companyxid and  forload=@ucn"
                    cmd_claimed = New SqlCommand(sql_claimed, conionline)
                    cmd_claimed.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                    cmd_claimed.Parameters.AddWithValue("@ucn", ucn.Text)


                    Dim conlocal As New SqlConnection(strconnection)
                    conlocal.Open()

                    Using bulkCopylocal As SqlBulkCopy = New SqlBulkCopy(conlocal)
                        bulkCopylocal.DestinationTableName = "arcadia_acct_invoice3_stock_deleted"
                        Dim dataReaderonline = cmd_claimed.ExecuteReader()
                        ' At most 200 rows were claimed, so a normal run sends them as one 200-row
                        ' batch. Rows are paired with local columns by ordinal position, since no
                        ' mappings are set.
                        bulkCopylocal.BatchSize = 200
                        bulkCopylocal.WriteToServer(dataReaderonline)

                        dataReaderonline.Close()
                        conlocal.Close()

                        Dim con_online_two As New SqlConnection(connection_setting("db.example/app_db"))
                        con_online_two.Open()
                        Dim sql2 As String
                        ' Releasing the claim stops the next run's read-back from picking these
                        ' rows up again. They also drop out of the search query, because their
                        ' internet text now includes ucn as a word.
                        sql2 = "update arcadia_acct_invoice3_stock_deleted set forload='done' where companyxid =@companyxid and forload=@ucn"
                        Dim cmd2 As SqlCommand
                        cmd2 = New SqlCommand(sql2, con_online_two)
                        cmd2.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                        cmd2.Parameters.AddWithValue("@ucn", ucn.Text)
                        cmd2.ExecuteNonQuery()
                        cmd2.CommandTimeout = 0
                        con_online_two.Dispose()

                        Dim con_local As New SqlConnection(strconnection)
                        con_local.Open()
                        Dim cmdon_downloaded As SqlCommand
                        Dim sqlon_downloaded As String
                        ' Matches by substring, so every local row of the company whose internet
                        ' contains ucn becomes 'downloaded'. Besides the rows just copied, this
                        ' includes a code contained in a longer one, such as T1 within T12.
                        sqlon_downloaded = "update arcadia_acct_invoice3_stock_deleted set internet='downloaded' where companyxid =@companyxid and internet LIKE '%' + @ucn + '%'"
                        cmdon_downloaded = New SqlCommand(sqlon_downloaded, con_local)
                        cmdon_downloaded.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                        cmdon_downloaded.Parameters.AddWithValue("@ucn", ucn.Text)
                        cmdon_downloaded.ExecuteNonQuery()
                        cmdon_downloaded.CommandTimeout = 0
                        con_local.Dispose()

                    End Using
                    ' Cleared so the next claim, here or in download_deleted_sales, cannot reuse
                    ' this batch's old internet value.
                    forglobalucn = ""

                    conionline.Close()

                End If
                ' Closing con_online also frees the reader from the first query, which was never
                ' closed on its own.
                con_online.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same claim, copy and mark sequence as download_deleted_stock, applied to the deleted-sales
    ''' table. It is gated by the same check_download_stock box.
    ''' </summary>
    Sub download_deleted_sales()
        Try
            CheckForIllegalCrossThreadCalls = False


            If check_download_stock.Checked = True Then
                Dim con_online As New SqlConnection(connection_setting("db.example/app_db"))
                con_online.Open()

                Dim cmds As System.Data.SqlClient.SqlCommand
                Dim myreaders As System.Data.SqlClient.SqlDataReader
                ' Searches for rows lacking ucn as a space-separated word, as in the stock
                ' version. With an empty ucn only rows with a NULL internet qualify.
                Dim sqls As String = "SELECT  * FROM arcadia_acct_invoice3_deleted where companyxid =@companyxid and  ((' ' + internet + ' ' NOT LIKE '% ' + @ucn + ' %' AND @ucn <> '') OR internet IS NULL)"
                cmds = New SqlCommand(sqls, con_online)
                cmds.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cmds.Parameters.AddWithValue("@ucn", ucn.Text)
                myreaders = cmds.ExecuteReader()
                If myreaders.Read Then

                    forglobalucn = If(IsDBNull(myreaders("internet")), "", myreaders("internet"))


                    Using Connection3 As New SqlConnection(connection_setting("db.example/app_db"))
                        Connection3.Open()
                        ' Claims up to 200 online rows that share the internet value just read,
                        ' sets forload to ucn, and appends ucn after two spaces. An internet of
                        ' "T1" becomes "T1  T2" for terminal T2.
                        Using command3 As New SqlCommand("update TOP(200) arcadia_acct_invoice3_deleted set  forload=@ucn,internet=@newinternet where companyxid =@companyxid and isnull(internet,'')=@oldinternet", Connection3)
                            command3.Parameters.AddWithValue("@ucn", ucn.Text)
                            command3.Parameters.AddWithValue("@newinternet", forglobalucn & "  " & ucn.Text)
                            command3.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                            command3.Parameters.AddWithValue("@oldinternet", If(forglobalucn, ""))
                            command3.ExecuteNonQuery()
                            command3.CommandTimeout = 0
                            Connection3.Close()
                        End Using
                    End Using


                    Dim conionline As New SqlConnection(connection_setting("db.example/app_db"))
                    conionline.Open()

                    Dim cmd_claimed As SqlCommand
                    ' Reads back every row still marked with this terminal's forload, including
                    ' any left by a run that stopped before the 'done' update.
                    Dim sql_claimed As String = "SELECT  * FROM arcadia_acct_invoice3_deleted where companyxid =@companyxid and  forload=@ucn"
                    cmd_claimed = New SqlCommand(sql_claimed, conionline)
                    cmd_claimed.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                    cmd_claimed.Parameters.AddWithValue("@ucn", ucn.Text)


                    Dim conlocal As New SqlConnection(strconnection)
                    conlocal.Open()

                    Using bulkCopylocal As SqlBulkCopy = New SqlBulkCopy(conlocal)
                        bulkCopylocal.DestinationTableName = "arcadia_acct_invoice3_deleted"
                        Dim dataReaderonline = cmd_claimed.ExecuteReader()
                        ' The claim is capped at 200, so one normal run sends at most one full
                        ' batch.
                        bulkCopylocal.BatchSize = 200
                        bulkCopylocal.WriteToServer(dataReaderonline)

                        dataReaderonline.Close()
                        conlocal.Close()


                        Dim con_online_two As New SqlConnection(connection_setting("db.example/app_db"))
                        con_online_two.Open()
                        Dim sql2 As String
                        sql2 = "update arcadia_acct_invoice3_deleted set forload='done' where companyxid =@companyxid and forload=@ucn"
                        Dim cmd2 As SqlCommand
                        cmd2 = New SqlCommand(sql2, con_online_two)
                        cmd2.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                        cmd2.Parameters.AddWithValue("@ucn", ucn.Text)
                        cmd2.ExecuteNonQuery()
                        cmd2.CommandTimeout = 0
                        con_online_two.Dispose()

                        Dim con_local As New SqlConnection(strconnection)
                        con_local.Open()
                        Dim cmdon_downloaded As SqlCommand
                        Dim sqlon_downloaded As String
                        ' Substring match again: a local row whose internet merely contains the
                        ' ucn text is also set to 'downloaded'.
                        sqlon_downloaded = "update arcadia_acct_invoice3_deleted set internet='downloaded' where companyxid =@companyxid and internet LIKE '%' + @ucn + '%'"
                        cmdon_downloaded = New SqlCommand(sqlon_downloaded, con_local)
                        cmdon_downloaded.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                        cmdon_downloaded.Parameters.AddWithValue("@ucn", ucn.Text)
                        cmdon_downloaded.ExecuteNonQuery()
                        cmdon_downloaded.CommandTimeout = 0
                        con_local.Dispose()

                    End Using
                    forglobalucn = ""

                    conionline.Close()

                End If
                con_online.Close()
            End If

            ' Runs even when the checkbox is unticked or no row was found, so each sales download
            ' pass is followed by a deleted-stock upload. If that worker is still busy,
            ' RunWorkerAsync throws, and the exception is dropped.
            bg_upload_deleted_stock.RunWorkerAsync()


        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Pushes locally deleted stock rows online in passes of up to 500 rows, using the same claim,
    ''' copy and 'done' steps as upload_transaction. The online copies carry internet equal to this
    ''' terminal's ucn, so download_deleted_stock on this terminal skips them while other terminals
    ''' pick them up. For example, a row uploaded by T1 arrives with internet "T1", which T2's
    ''' search accepts and T1's search rejects.
    ''' </summary>
    Sub upload_deleted_stock()
        Try
            CheckForIllegalCrossThreadCalls = False


            Dim cnn4 As SqlConnection
            cnn4 = New SqlConnection(strconnection)
            cnn4.Open()

            Dim sqlupdate As String
            ' Unlike upload_transaction, only the literal 'update' marker counts here; rows with a
            ' NULL internet are never uploaded.
            sqlupdate = "update Top(500) arcadia_acct_invoice3_stock_deleted set internet=@ucn where companyxid =@companyxid and  internet='update' "
            Dim cmdupdate As SqlCommand
            cmdupdate = New SqlCommand(sqlupdate, cnn4)
            cmdupdate.Parameters.AddWithValue("@ucn", ucn.Text)
            cmdupdate.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            cmdupdate.ExecuteNonQuery()
            cmdupdate.CommandTimeout = 0

            cnn4.Dispose()


            Dim connote As SqlConnection
            connote = New SqlConnection(strconnection)
            connote.Open()


            Dim sqllookup_forrecount As String
            ' Picks up every row still holding ucn, including rows left from a pass that failed
            ' before the 'done' update.
            sqllookup_forrecount = "SELECT  * FROM arcadia_acct_invoice3_stock_deleted where companyxid =@companyxid and internet =@ucn"

            Dim cmdlookup1_forrecount As SqlCommand
            Dim myreader_forrecount As SqlDataReader
            cmdlookup1_forrecount = New SqlCommand(sqllookup_forrecount, connote)
            cmdlookup1_forrecount.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            cmdlookup1_forrecount.Parameters.AddWithValue("@ucn", ucn.Text)


            '===================INSERT TO ONLINE===================================================================='===================INSERT TO ONLINE===================================================================='===================INSERT TO ONLINE===================================================================
            '===================INSERT TO ONLINE===================================================================='===================INSERT TO ONLINE===================================================================='===================INSERT TO ONLINE===================================================================
            '===================INSERT TO ONLINE===================================================================='===================INSERT TO ONLINE===================================================================='===================INSERT TO ONLINE===================================================================

            'EXPORT DATA TO ONLINE SERVER
            Dim conionline As New SqlConnection(connection_setting("db.example/app_db"))
            conionline.Open()

            Using bulkCopyonline As SqlBulkCopy = New SqlBulkCopy(conionline)
                bulkCopyonline.DestinationTableName = "arcadia_acct_invoice3_stock_deleted"
                myreader_forrecount = cmdlookup1_forrecount.ExecuteReader()
                ' A BatchSize of 0 sends all selected rows in a single batch.
                bulkCopyonline.BatchSize = 0
                bulkCopyonline.WriteToServer(myreader_forrecount)

                myreader_forrecount.Close()
                conionline.Close()
            End Using

            Dim connote_local As SqlConnection
            connote_local = New SqlConnection(strconnection)
            connote_local.Open()


            Dim sqlon24 As String
            ' Marks the rows whose internet is still ucn, the set that was copied above. If an
            ' exception happens before this point, they keep ucn and are sent again on the next
            ' pass.
            sqlon24 = "update arcadia_acct_invoice3_stock_deleted set  internet='done' where companyxid =@companyxid and internet=@ucn "
            Dim cmdon24 As SqlCommand
            cmdon24 = New SqlCommand(sqlon24, connote_local)
            cmdon24.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            cmdon24.Parameters.AddWithValue("@ucn", ucn.Text)
            cmdon24.ExecuteNonQuery()
            cmdon24.CommandTimeout = 0

            connote_local.Dispose()


            ' connote is closed only after the local 'done' update, so the source connection stays
            ' open through the whole pass.
            connote.Close()

        Catch ex As Exception

        End Try
    End Sub

End Class
