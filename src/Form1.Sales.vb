' Moves sales, reprint and stock rows from the local database to an online copy, and also handles
' the form state around those moves. Each upload method works in three steps, each on its own
' connection and in this order: it tags this company's local rows marked 'update' with the
' ucn.Text value, bulk-copies the tagged rows to the same-named online table, then sets those rows
' to 'done'. Recording a sale inserts the local row already marked 'done', so no tagging step
' picks it up. It then writes varinternet and ucn.Text onto the online row whose sn is sn2. Every
' SQL value goes through add_text_parameter as text.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Mail
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class Form1

    ''' <summary>
    ''' Uploads pending local invoice rows for the company in varcompanyxid2. The ucn.Text value is
    ''' the batch tag that links the three steps: the tag update, the select, and the 'done' update
    ''' all match on it.
    ''' </summary>
    Sub sales_list()
        Try
            ' Turns off the cross-thread control check, so reading ucn.Text here does not throw
            ' that check's InvalidOperationException when this runs off the UI thread.
            CheckForIllegalCrossThreadCalls = False

            Dim connectionB4 As New SqlClient.SqlConnection(strconnection)
            connectionB4.Open()

            ' Tagging first fixes the set of rows for this run. A row that turns 'update' after
            ' this statement is neither copied nor marked 'done', so it waits for the next run.
            ' Rows with status 'Web' are left out of every step.
            Dim SQL3 As String = "update arcadia_acct_invoice3 set internet=@internet where companyxid =@companyxid and internet ='update' and status <>'Web'"
            Dim command As New SqlClient.SqlCommand(SQL3, connectionB4)
            add_text_parameter(command, "@internet", ucn.Text)
            add_text_parameter(command, "@companyxid", varcompanyxid2)
            command.ExecuteNonQuery()
            command.CommandTimeout = 0
            connectionB4.Dispose()

            Dim connectionBtm3 As New SqlClient.SqlConnection(strconnection)
            connectionBtm3.Open()

            ' Picks up rows tagged by this run, and also any rows left tagged by an earlier run
            ' that failed before its 'done' step, provided ucn.Text holds the same value.
            Dim strSQL As String = "SELECT  * FROM arcadia_acct_invoice3 where companyxid =@companyxid and status <>'Web' and (internet =@internet)"

            Dim cmdSource As New SqlClient.SqlCommand(strSQL, connectionBtm3)
            add_text_parameter(cmdSource, "@companyxid", varcompanyxid2)
            add_text_parameter(cmdSource, "@internet", ucn.Text)

            ' destConnection is the destination of the copy. The reader keeps connectionBtm3 busy,
            ' so the writer needs a separate connection.
            Dim destConnection As New SqlClient.SqlConnection(connection_setting("SQL5109.site4now.net/db_example"))

            destConnection.Open()


            ' With no ColumnMappings, SqlBulkCopy matches source and destination columns by
            ' position. The SELECT * order of the local table must therefore line up with the
            ' online table's column order.
            Using bc As New SqlBulkCopy(destConnection)
                bc.DestinationTableName = "arcadia_acct_invoice3"

                Dim dr As SqlDataReader = cmdSource.ExecuteReader
                ' With a BatchSize of 0, all tagged rows go in one batch, which the server keeps
                ' whole or not at all. So a failed copy leaves no rows online for the next run,
                ' which sends the still-tagged rows again, to duplicate.
                bc.BatchSize = 0
                ' WriteToServer reads dr to its end, so every tagged row is sent before the reader
                ' is closed.
                bc.WriteToServer(dr)
                dr.Close()
                destConnection.Close()
            End Using
            connectionBtm3.Close()

            Dim connectionC22 As New SqlClient.SqlConnection(strconnection)
            connectionC22.Open()

            ' Runs only if the copy did not throw, because an exception jumps straight to the
            ' Catch and leaves the rows tagged. This filter has no companyxid or status condition,
            ' so every local row carrying the tag is marked 'done', whatever its company.
            Dim SQL As String = "update arcadia_acct_invoice3 set internet='done' where internet =@internet "
            Dim done_command As New SqlClient.SqlCommand(SQL, connectionC22)
            add_text_parameter(done_command, "@internet", ucn.Text)
            done_command.ExecuteNonQuery()
            done_command.CommandTimeout = 0
            connectionC22.Dispose()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same tag, copy and 'done' sequence as sales_list, run against the reprint table. Its local
    ''' and online tables must keep the same column order for the positional bulk copy.
    ''' </summary>
    Sub sales_list_print()
        Try
            CheckForIllegalCrossThreadCalls = False

            Dim connectionB4 As New SqlClient.SqlConnection(strconnection)
            connectionB4.Open()

            Dim SQL3 As String = "update arcadia_acct_invoice3_reprint set internet=@internet where companyxid =@companyxid and internet ='update' and status <>'Web'"
            Dim command As New SqlClient.SqlCommand(SQL3, connectionB4)
            add_text_parameter(command, "@internet", ucn.Text)
            add_text_parameter(command, "@companyxid", varcompanyxid2)
            command.ExecuteNonQuery()
            command.CommandTimeout = 0
            connectionB4.Dispose()

            Dim connectionBtm3 As New SqlClient.SqlConnection(strconnection)
            connectionBtm3.Open()

            Dim strSQL As String = "SELECT  * FROM arcadia_acct_invoice3_reprint where companyxid =@companyxid and status <>'Web' and (internet =@internet)"

            Dim cmdSource As New SqlClient.SqlCommand(strSQL, connectionBtm3)
            add_text_parameter(cmdSource, "@companyxid", varcompanyxid2)
            add_text_parameter(cmdSource, "@internet", ucn.Text)

            Dim destConnection As New SqlClient.SqlConnection(connection_setting("SQL5109.site4now.net/db_example"))

            destConnection.Open()


            ' The reader holds connectionBtm3, so the writer uses destConnection, which points at
            ' the online database.
            Using bc As New SqlBulkCopy(destConnection)
                bc.DestinationTableName = "arcadia_acct_invoice3_reprint"

                Dim dr As SqlDataReader = cmdSource.ExecuteReader
                bc.BatchSize = 0
                bc.WriteToServer(dr)
                dr.Close()
                destConnection.Close()
            End Using
            connectionBtm3.Close()

            Dim connectionC22 As New SqlClient.SqlConnection(strconnection)
            connectionC22.Open()

            ' As in sales_list, this runs only after a successful copy and marks every row with
            ' the tag, whatever its company.
            Dim SQL As String = "update arcadia_acct_invoice3_reprint set internet='done' where internet =@internet "
            Dim done_command As New SqlClient.SqlCommand(SQL, connectionC22)
            add_text_parameter(done_command, "@internet", ucn.Text)
            done_command.ExecuteNonQuery()
            done_command.CommandTimeout = 0
            connectionC22.Dispose()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stock version of the upload sequence. Unlike the two invoice uploads, it has no status
    ''' filter, so rows of every status are tagged and sent.
    ''' </summary>
    Sub newstock()
        Try
            CheckForIllegalCrossThreadCalls = False
            Dim connectionb4 As New SqlClient.SqlConnection(strconnection)
            connectionb4.Open()

            Dim SQL3 As String = "update arcadia_acct_invoice3_stock set  internet=@internet where companyxid =@companyxid and internet ='update'"
            Dim command As New SqlClient.SqlCommand(SQL3, connectionb4)
            add_text_parameter(command, "@internet", ucn.Text)
            add_text_parameter(command, "@companyxid", varcompanyxid2)
            command.ExecuteNonQuery()
            command.CommandTimeout = 0
            connectionb4.Dispose()

            Dim connectionBtm3 As New SqlClient.SqlConnection(strconnection)
            connectionBtm3.Open()

            ' Selects only this company's tagged rows, but the later 'done' update matches on the
            ' tag alone.
            Dim strSQL As String = "SELECT  * FROM arcadia_acct_invoice3_stock where companyxid =@companyxid and internet =@internet"

            Dim cmdSource As New SqlClient.SqlCommand(strSQL, connectionBtm3)
            add_text_parameter(cmdSource, "@companyxid", varcompanyxid2)
            add_text_parameter(cmdSource, "@internet", ucn.Text)

            Dim destConnection As New SqlClient.SqlConnection(connection_setting("SQL5109.site4now.net/db_example"))

            destConnection.Open()


            ' Columns map by position, the same as in the invoice uploads.
            Using bc As New SqlBulkCopy(destConnection)
                bc.DestinationTableName = "arcadia_acct_invoice3_stock"

                Dim dr As SqlDataReader = cmdSource.ExecuteReader
                bc.BatchSize = 0
                bc.WriteToServer(dr)
                dr.Close()
                destConnection.Close()
            End Using
            connectionBtm3.Close()

            Dim connectioncc22 As New SqlClient.SqlConnection(strconnection)
            connectioncc22.Open()

            ' Reached only when the bulk copy completed. Otherwise the rows keep the tag and are
            ' copied again by the next run that uses the same ucn.Text.
            Dim SQL As String = "update arcadia_acct_invoice3_stock set internet='done' where internet =@internet "
            Dim done_command As New SqlClient.SqlCommand(SQL, connectioncc22)
            add_text_parameter(done_command, "@internet", ucn.Text)
            done_command.ExecuteNonQuery()
            done_command.CommandTimeout = 0
            connectioncc22.Dispose()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Requests a stop of every upload and download worker, and turns Button1 red and enables it so
    ''' a new run can be started.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        Try
            Button1.BackColor = Color.Red
            Button1.Text = "File Uploading Stoped....."
            Button1.Enabled = True
            ' CancelAsync only sets CancellationPending, so a worker stops only where its own code
            ' checks that flag. If a worker has WorkerSupportsCancellation off, CancelAsync
            ' throws, and the Catch then skips every worker listed after it.
            upload_inventory_summary.CancelAsync()
            download_inventory.CancelAsync()
            Upload_sales.CancelAsync()
            download_sales.CancelAsync()
            upload_new_stock.CancelAsync()
            download_new_stock.CancelAsync()
            glcode_update.CancelAsync()
            Upload_ecommerce.CancelAsync()
            ' Upload_ecommerce is disposed right after the cancel request, without waiting for its
            ' work to end.
            Upload_ecommerce.Dispose()
            Client_upload.CancelAsync()
            Client_download.CancelAsync()
            Upload_user.CancelAsync()
            Download_user.CancelAsync()


        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Sets invoice fields and text boxes back to empty strings. Many of these fields feed
    ''' add_sales_parameters, such as users, othernote, totalpayable, total_qty, subtotal, totalvat,
    ''' invoiceno, varCompanyName, companyaddress, bankinfo, unittotal and contactperson. An insert
    ''' made before they are refilled therefore stores empty text in those columns.
    ''' </summary>
    Sub subclearing()
        Try

            users = ""
            amountword.Text = ""
            firstname.Text = ""
            othernote = ""
            totalpayable = ""
            invoicebalance.Text = ""
            previousbal.Text = ""
            ppayment.Text = ""
            discount.Text = ""
            total_qty = ""
            telephone.Text = ""
            otherinvoicenumber = ""
            account_description = ""
            account_no = ""
            clientfileno.Text = ""
            subtotal = ""
            totalvat = ""
            total.Text = ""
            invoiceno = ""
            varCompanyName = ""
            companyaddress = ""
            cusname.Text = ""
            account_no2.Text = ""
            bankinfo = ""
            bankinfo = ""
            account_description2.Text = ""
            total6.Text = ""
            acct_type.Text = ""
            acct_description.Text = ""
            acct_no.Text = ""
            account_type2.Text = ""
            generaljournal.Text = ""
            currentperiod.Text = ""
            currentyear.Text = ""
            unsaved.Text = ""
            unsaved2.Text = ""
            forvar7.Text = ""
            total4.Text = ""
            total5.Text = ""
            unittotal = ""
            expdate.Text = ""
            expno.Text = ""
            grossincome.Text = ""
            contactperson = ""
            forunittotal.Text = ""
            exp.Text = ""
            issuedate.Text = ""

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Empties the online account chart table, then marks every local row 'update' so the whole
    ''' chart can be sent again. It proceeds only when the master password matches.
    ''' </summary>
    Sub refreshing_stock_list()
        Try
            CheckForIllegalCrossThreadCalls = False
            ' The panel is made visible before the check and is left visible when the password
            ' does not match.
            password_panel.Visible = True

            ' On a mismatch the method returns before either database is touched.
            If master_password.Text = setting("master_password") Then

            Else
                Exit Sub
            End If

            ' The online table is emptied first. If the local update below then fails, the Catch
            ' swallows the error and the online table stays empty until some later upload refills
            ' it.
            Dim connectionbtm As New SqlClient.SqlConnection(connection_setting("SQL5109.site4now.net/db_example"))
            connectionbtm.Open()
            Dim SQL As String = "truncate table payroll_accountchart_accountid "
            Dim data As New SqlClient.SqlCommand(SQL, connectionbtm)
            data.ExecuteNonQuery()
            data.CommandTimeout = 0
            connectionbtm.Dispose()

            Dim connectionc22 As New SqlClient.SqlConnection(strconnection)
            connectionc22.Open()
            ' Has no WHERE clause, so every local row of every company is flagged. It uses the
            ' same 'update' marker that the upload methods above pick rows up by.
            Dim SQLC1 As String = "update payroll_accountchart_accountid set internet='update' "
            Dim command As New SqlClient.SqlCommand(SQLC1, connectionc22)
            command.ExecuteNonQuery()
            command.CommandTimeout = 0
            connectionc22.Dispose()

            connectionc22.Dispose()


        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Puts the toolbar label back to its idle text once the worker ends. It does not check e.Error
    ''' or e.Cancelled, so the label looks the same after a success or a failure.
    ''' </summary>
    Private Sub Refreshing_Stocklist_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles Refreshing_Stocklist.RunWorkerCompleted

        Try
            ToolStripLabel3.BackColor = Color.Gray
            ToolStripLabel3.Text = "Refresh Stock List"
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets printer_status to 'printed' on every row of both local invoice tables, with no company
    ''' filter.
    ''' </summary>
    Sub refresh_sales_list()
        Try

            Dim connectionB4 As New SqlClient.SqlConnection(strconnection)
            connectionB4.Open()

            ' Two UPDATE statements sent as one batch and run by a single ExecuteNonQuery. An
            ' error in the first stops the message below from showing.
            Dim SQL3 As String = "update arcadia_acct_invoice3 set printer_status='printed'

update arcadia_acct_invoice3_reprint set printer_status='printed'

"
            Dim command As New SqlClient.SqlCommand(SQL3, connectionB4)
            command.ExecuteNonQuery()
            command.CommandTimeout = 0
            connectionB4.Dispose()

            connectionB4.Dispose()

            ' Shown only when both updates completed, because any exception skips to the empty
            ' Catch.
            MsgBox("Cleared")

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets the label to "Printer log cleared" whenever the worker ends, including when it ended
    ''' through an error.
    ''' </summary>
    Private Sub refresh_saleslist_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles refresh_saleslist.RunWorkerCompleted

        Try
            ToolStripLabel2.BackColor = Color.Gray
            ToolStripLabel2.Text = "Printer log cleared"
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Lowers the item's stock by the sold quantity, inserts the sale locally as already sent, then
    ''' sets the online row's internet value. The stock update and the insert share one local
    ''' transaction, so an insert that fails leaves the stock as it was.
    ''' </summary>
    Sub update_inventory_qty_and_insert_sales()
        ' Created before the Try so the Finally can always dispose it. Disposing it with the
        ' transaction still open rolls that transaction back.
        Dim connection2 As New SqlClient.SqlConnection(strconnection)
        ' Starts as Nothing so the Finally can tell whether the online connection was ever
        ' created.
        Dim connection22 As SqlClient.SqlConnection = Nothing
        Try
            connection2.Open()
            Dim sale As SqlClient.SqlTransaction = connection2.BeginTransaction()

            ' An empty unitqty skips the stock change, and the sale is still inserted.
            If unitqty = "" Then
            Else

                ' Implicit String to Decimal conversion. Text that is not numeric throws here,
                ' before anything is written, and the Finally then rolls back the open
                ' transaction.
                Dim unitqtyy As Decimal = unitqty

                ' New stock level is the current quantity minus the sold quantity. For example,
                ' totalqtyy 10 and unitqty "3" give 7, which is stored as the text "7". Nothing
                ' stops the result from going below zero.
                Dim totalaq = Decimal.Subtract(totalqtyy, unitqtyy)


                ' Matches the item by companyxid and description2. If no row matches, nothing is
                ' changed and the insert still goes ahead.
                Dim SQLtot2 As String = "update payroll_accountchart_accountid set inventory_qty =@inventory_qty where companyxid =@companyxid and description2 =@description2"
                Dim commandtot2 As New SqlClient.SqlCommand(SQLtot2, connection2, sale)
                add_text_parameter(commandtot2, "@inventory_qty", CStr(totalaq))
                add_text_parameter(commandtot2, "@companyxid", varcompanyxid2)
                add_text_parameter(commandtot2, "@description2", description2)
                commandtot2.ExecuteNonQuery()
                commandtot2.CommandTimeout = 0

            End If


            Dim SQL As String
            ' When end_sales equals the compared text, the first SQL leaves the end_sales column
            ' out of the insert, so the table supplies its own value for it. Otherwise end_sales
            ' is stored. The two statements differ only in that column.
            If end_sales = "1/1/1900" Then
                ' internet is written as the literal 'done', so the tagging updates, which look
                ' for 'update', never send this row from the local side.
                SQL = "insert into arcadia_acct_invoice3 (printer_status,printer,companyxid, companyx, companyxgroup, expensenumber, inventory, forload, mainsn2, mainsn, withholding, " _
              & "contactperson, picturecode, otherinvoicenumber, incomedescription, dmonth, dyear, incomeaccount, account_type, " _
              & "account_description, account_no, status, last_item, last_title, last_dgroup, clientcode, expatriates, " _
              & "nationality, subfileno, users, title, dgroup, item, unitqty, description, unitprice, tax, incometype, groupname, amount, officer, " _
              & "subtotal, totalvat, amountinwords, invoicenote, previousbalance, invoiceno, companyname, companyaddress, " _
              & "clientname, clientaddress, unittotal, vat, name, type, picture, othernote, tin, bankinfo, type2, ddate,description2,sales_expenses, " _
              & "expenseid, expense_amount,total_qty, totalpayable, totalpaid, balance, expiry_date, note, start_date, client_name, " _
              & "time_in, time_out, time_out_date,internet)values (@printer_status,@printer,@companyxid,@companyx,@companyxgroup,@expensenumber,@inventory,@forload,@mainsn2,@mainsn,@withholding," _
              & "@contactperson,@picturecode,@otherinvoicenumber,@incomedescription,@dmonth,@dyear,@incomeaccount,@account_type,@account_description,@account_no,@status,@last_item,@last_title,@last_dgroup," _
              & "@clientcode,@expatriates,@nationality,@subfileno,@users,@title,@dgroup,@item,@unitqty,@description,@unitprice,@tax,@incometype,@groupname,@amount,@officer," _
              & "@subtotal,@totalvat,@amountinwords,@invoicenote,@previousbalance,@invoiceno,@companyname,@companyaddress," _
              & "@clientname,@clientaddress,@unittotal,@vat,@name,@type,@picture,@othernote,@tin,@bankinfo,@type2,@ddate,@description2,@sales_expenses,@expenseid,@expense_amount,@total_qty," _
              & "@totalpayable,@totalpaid,@balance,@expiry_date,@note,@start_date,@client_name,@time_in," _
              & "@time_out,@time_out_date,'done')"
            Else
                SQL = "insert into arcadia_acct_invoice3 (printer_status,printer,companyxid, companyx, companyxgroup, expensenumber, inventory, forload, mainsn2, mainsn, withholding, " _
               & "contactperson, picturecode, otherinvoicenumber, incomedescription, dmonth, dyear, incomeaccount, account_type, " _
               & "account_description, account_no, status, last_item, last_title, last_dgroup, clientcode, expatriates, " _
               & "nationality, subfileno, users, title, dgroup, item, unitqty, description, unitprice, tax, incometype, groupname, amount, officer, " _
               & "subtotal, totalvat, amountinwords, invoicenote, previousbalance, invoiceno, companyname, companyaddress, " _
               & "clientname, clientaddress, unittotal, vat, name, type, picture, othernote, tin, bankinfo, type2, ddate, end_sales, description2,sales_expenses, " _
               & "expenseid, expense_amount,total_qty, totalpayable, totalpaid, balance, expiry_date, note, start_date, client_name, " _
               & "time_in, time_out, time_out_date,internet)values (@printer_status,@printer,@companyxid,@companyx,@companyxgroup,@expensenumber,@inventory,@forload,@mainsn2,@mainsn,@withholding," _
               & "@contactperson,@picturecode,@otherinvoicenumber,@incomedescription,@dmonth,@dyear,@incomeaccount,@account_type,@account_description,@account_no,@status,@last_item,@last_title,@last_dgroup," _
               & "@clientcode,@expatriates,@nationality,@subfileno,@users,@title,@dgroup,@item,@unitqty,@description,@unitprice,@tax,@incometype,@groupname,@amount,@officer," _
               & "@subtotal,@totalvat,@amountinwords,@invoicenote,@previousbalance,@invoiceno,@companyname,@companyaddress," _
               & "@clientname,@clientaddress,@unittotal,@vat,@name,@type,@picture,@othernote,@tin,@bankinfo,@type2,@ddate,@end_sales,@description2,@sales_expenses,@expenseid,@expense_amount,@total_qty," _
               & "@totalpayable,@totalpaid,@balance,@expiry_date,@note,@start_date,@client_name,@time_in," _
               & "@time_out,@time_out_date,'done')"
            End If

            ' The command must carry the transaction. A command on a connection with a pending
            ' local transaction but no Transaction set throws when it executes.
            Dim command As New SqlClient.SqlCommand(SQL, connection2, sale)
            add_sales_parameters(command)
            Dim DR As SqlClient.SqlDataReader
            ' The insert runs when ExecuteReader is called. The reader is closed before the
            ' commit.
            DR = command.ExecuteReader
            command.CommandTimeout = 50
            DR.Close()
            ' The stock update and the sale insert become permanent together here. Anything that
            ' fails after this point leaves both in place.
            sale.Commit()

            connection2.Dispose()

            ' The online write happens only after the local commit, so a failure here leaves the
            ' local sale recorded while the online row is unchanged.
            connection22 = New SqlClient.SqlConnection(connection_setting("SQL5109.site4now.net/db_example"))
            connection22.Open()
            Dim SQL2 As String = "update arcadia_acct_invoice3 set internet=@internet where sn =@sn "
            Dim online_command2 As New SqlClient.SqlCommand(SQL2, connection22)
            ' The value is varinternet, a space, then ucn.Text. For example, "A" and "B" give "A
            ' B".
            add_text_parameter(online_command2, "@internet", varinternet & " " & ucn.Text)
            ' sn2 picks the single online row to update. If no row has that sn, nothing changes
            ' and no error is raised.
            add_text_parameter(online_command2, "@sn", sn2)
            online_command2.ExecuteNonQuery()
            online_command2.CommandTimeout = 0
            connection22.Dispose()

            connection22.Dispose()

        Catch ex As Exception
            ' Errors go only to the console, so a WinForms user sees no message and the caller
            ' cannot tell that the sale failed.
            Console.WriteLine("An error occurred: " & ex.Message)
        Finally
            ' Closing rolls back a transaction not committed, with the stock update in it.
            connection2.Dispose()
            ' Calling Dispose again on a connection already disposed has no further effect.
            If connection22 IsNot Nothing Then connection22.Dispose()
        End Try

    End Sub


    ''' <summary>
    ''' Inserts the sale into the reprint table and updates the matching online reprint row. It has
    ''' no stock change and no transaction, so the insert commits by itself as soon as it runs.
    ''' </summary>
    Sub update_inventory_qty_and_insert_sales_print()
        ' Both connections are declared without a value, so dispose_connections can receive
        ' Nothing if the Try fails before they are assigned.
        Dim connectionA1, connection22 As SqlClient.SqlConnection
        Try


            connectionA1 = New SqlClient.SqlConnection(strconnection)
            connectionA1.Open()

            Dim SQL As String
            ' Same choice as in the sales insert: end_sales is omitted or included depending on
            ' its value, and internet is stored as 'done'.
            If end_sales = "1/1/1900" Then
                SQL = "insert into arcadia_acct_invoice3_reprint (printer_status,printer,companyxid, companyx, companyxgroup, expensenumber, inventory, forload, mainsn2, mainsn, withholding, " _
                           & "contactperson, picturecode, otherinvoicenumber, incomedescription, dmonth, dyear, incomeaccount, account_type, " _
                           & "account_description, account_no, status, last_item, last_title, last_dgroup, clientcode, expatriates, " _
                           & "nationality, subfileno, users, title, dgroup, item, unitqty, description, unitprice, tax, incometype, groupname, amount, officer, " _
                           & "subtotal, totalvat, amountinwords, invoicenote, previousbalance, invoiceno, companyname, companyaddress, " _
                           & "clientname, clientaddress, unittotal, vat, name, type, picture, othernote, tin, bankinfo, type2, ddate,description2,sales_expenses, " _
                           & "expenseid, expense_amount,total_qty, totalpayable, totalpaid, balance, expiry_date, note, start_date, client_name, " _
                           & "time_in, time_out, time_out_date,internet)values (@printer_status,@printer,@companyxid,@companyx,@companyxgroup,@expensenumber,@inventory,@forload,@mainsn2,@mainsn,@withholding," _
                           & "@contactperson,@picturecode,@otherinvoicenumber,@incomedescription,@dmonth,@dyear,@incomeaccount,@account_type,@account_description,@account_no,@status,@last_item,@last_title,@last_dgroup," _
                           & "@clientcode,@expatriates,@nationality,@subfileno,@users,@title,@dgroup,@item,@unitqty,@description,@unitprice,@tax,@incometype,@groupname,@amount,@officer," _
                           & "@subtotal,@totalvat,@amountinwords,@invoicenote,@previousbalance,@invoiceno,@companyname,@companyaddress," _
                           & "@clientname,@clientaddress,@unittotal,@vat,@name,@type,@picture,@othernote,@tin,@bankinfo,@type2,@ddate,@description2,@sales_expenses,@expenseid,@expense_amount,@total_qty," _
                           & "@totalpayable,@totalpaid,@balance,@expiry_date,@note,@start_date,@client_name,@time_in," _
                           & "@time_out,@time_out_date,'done')"
            Else
                SQL = "insert into arcadia_acct_invoice3_reprint (printer_status,printer,companyxid, companyx, companyxgroup, expensenumber, inventory, forload, mainsn2, mainsn, withholding, " _
               & "contactperson, picturecode, otherinvoicenumber, incomedescription, dmonth, dyear, incomeaccount, account_type, " _
               & "account_description, account_no, status, last_item, last_title, last_dgroup, clientcode, expatriates, " _
               & "nationality, subfileno, users, title, dgroup, item, unitqty, description, unitprice, tax, incometype, groupname, amount, officer, " _
               & "subtotal, totalvat, amountinwords, invoicenote, previousbalance, invoiceno, companyname, companyaddress, " _
               & "clientname, clientaddress, unittotal, vat, name, type, picture, othernote, tin, bankinfo, type2, ddate, end_sales, description2,sales_expenses, " _
               & "expenseid, expense_amount,total_qty, totalpayable, totalpaid, balance, expiry_date, note, start_date, client_name, " _
               & "time_in, time_out, time_out_date,internet)values (@printer_status,@printer,@companyxid,@companyx,@companyxgroup,@expensenumber,@inventory,@forload,@mainsn2,@mainsn,@withholding," _
               & "@contactperson,@picturecode,@otherinvoicenumber,@incomedescription,@dmonth,@dyear,@incomeaccount,@account_type,@account_description,@account_no,@status,@last_item,@last_title,@last_dgroup," _
               & "@clientcode,@expatriates,@nationality,@subfileno,@users,@title,@dgroup,@item,@unitqty,@description,@unitprice,@tax,@incometype,@groupname,@amount,@officer," _
               & "@subtotal,@totalvat,@amountinwords,@invoicenote,@previousbalance,@invoiceno,@companyname,@companyaddress," _
               & "@clientname,@clientaddress,@unittotal,@vat,@name,@type,@picture,@othernote,@tin,@bankinfo,@type2,@ddate,@end_sales,@description2,@sales_expenses,@expenseid,@expense_amount,@total_qty," _
               & "@totalpayable,@totalpaid,@balance,@expiry_date,@note,@start_date,@client_name,@time_in," _
               & "@time_out,@time_out_date,'done')"
            End If


            ' The insert runs under autocommit, so it stays even if the online update below fails.
            Dim command As New SqlClient.SqlCommand(SQL, connectionA1)
            add_sales_parameters(command)
            Dim DR As SqlClient.SqlDataReader
            DR = command.ExecuteReader
            command.CommandTimeout = 50

            ' Disposing the connection also closes the reader DR, which is never closed itself.
            connectionA1.Dispose()


            ' Like the sales path, this sets the online row with sn equal to sn2 to varinternet
            ' followed by a space and ucn.Text.
            connection22 = New SqlClient.SqlConnection(connection_setting("SQL5109.site4now.net/db_example"))
            connection22.Open()
            Dim SQL2 As String = "update arcadia_acct_invoice3_reprint set internet=@internet where sn =@sn "
            Dim online_command2 As New SqlClient.SqlCommand(SQL2, connection22)
            add_text_parameter(online_command2, "@internet", varinternet & " " & ucn.Text)
            add_text_parameter(online_command2, "@sn", sn2)
            online_command2.ExecuteNonQuery()
            online_command2.CommandTimeout = 0
            connection22.Dispose()


            connection22.Dispose()

        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        Finally
            ' Final cleanup of both connections. It also runs when the Try fails, and on success
            ' it runs after both connections were already disposed.
            dispose_connections(connectionA1, connection22)
        End Try

    End Sub

    ''' <summary>
    ''' Every SQL value in this file passes through here as a string parameter. The server converts
    ''' the text to each column's type, so a value that does not convert fails the whole statement.
    ''' </summary>
    Private Sub add_text_parameter(command As SqlClient.SqlCommand, name As String, value As String)
        ' A Nothing value becomes an empty string. A parameter whose value is Nothing is treated
        ' as not supplied and fails the command, so these columns get '' instead of NULL.
        command.Parameters.AddWithValue(name, If(value, ""))
    End Sub

    ''' <summary>
    ''' Supplies every parameter that either insert variant uses, taking the values from the form's
    ''' fields. Both sales insert methods share it.
    ''' </summary>
    Private Sub add_sales_parameters(command As SqlClient.SqlCommand)
        add_text_parameter(command, "@printer_status", varprinter_status)
        add_text_parameter(command, "@printer", varprinter)
        add_text_parameter(command, "@companyxid", varcompanyxid2)
        add_text_parameter(command, "@companyx", companyx)
        add_text_parameter(command, "@companyxgroup", companyxgroup)
        add_text_parameter(command, "@expensenumber", expensenumber)
        add_text_parameter(command, "@inventory", inventory)
        add_text_parameter(command, "@forload", forload)
        add_text_parameter(command, "@mainsn2", mainsn2)
        add_text_parameter(command, "@mainsn", mainsn)
        add_text_parameter(command, "@withholding", withholding)
        add_text_parameter(command, "@contactperson", contactperson)
        add_text_parameter(command, "@picturecode", picturecode)
        add_text_parameter(command, "@otherinvoicenumber", otherinvoicenumber)
        add_text_parameter(command, "@incomedescription", incomedescription)
        add_text_parameter(command, "@dmonth", dmonth)
        add_text_parameter(command, "@dyear", dyear)
        add_text_parameter(command, "@incomeaccount", incomeaccount)
        add_text_parameter(command, "@account_type", account_type)
        add_text_parameter(command, "@account_description", account_description)
        add_text_parameter(command, "@account_no", account_no)
        add_text_parameter(command, "@status", status)
        add_text_parameter(command, "@last_item", last_item)
        add_text_parameter(command, "@last_title", last_title)
        add_text_parameter(command, "@last_dgroup", last_dgroup)
        add_text_parameter(command, "@clientcode", clientcode)
        add_text_parameter(command, "@expatriates", expatriates)
        add_text_parameter(command, "@nationality", nationality)
        add_text_parameter(command, "@subfileno", subfileno)
        add_text_parameter(command, "@users", users)
        add_text_parameter(command, "@title", title)
        add_text_parameter(command, "@dgroup", dgroup)
        add_text_parameter(command, "@item", item)
        add_text_parameter(command, "@unitqty", unitqty)
        add_text_parameter(command, "@description", description)
        add_text_parameter(command, "@unitprice", unitprice)
        add_text_parameter(command, "@tax", tax)
        add_text_parameter(command, "@incometype", incometype)
        add_text_parameter(command, "@groupname", groupname)
        add_text_parameter(command, "@amount", amount)
        add_text_parameter(command, "@officer", officer)
        add_text_parameter(command, "@subtotal", subtotal)
        add_text_parameter(command, "@totalvat", totalvat)
        add_text_parameter(command, "@amountinwords", amountinwords)
        add_text_parameter(command, "@invoicenote", invoicenote)
        add_text_parameter(command, "@previousbalance", previousbalance)
        add_text_parameter(command, "@invoiceno", invoiceno)
        ' The parameter names do not all match their sources: @companyname comes from
        ' varCompanyName and @name from Namex.
        add_text_parameter(command, "@companyname", varCompanyName)
        add_text_parameter(command, "@companyaddress", companyaddress)
        add_text_parameter(command, "@clientname", clientname)
        add_text_parameter(command, "@clientaddress", clientaddress)
        add_text_parameter(command, "@unittotal", unittotal)
        add_text_parameter(command, "@vat", vat)
        add_text_parameter(command, "@name", Namex)
        add_text_parameter(command, "@type", Type)
        add_text_parameter(command, "@picture", picture)
        add_text_parameter(command, "@othernote", othernote)
        add_text_parameter(command, "@tin", tin)
        add_text_parameter(command, "@bankinfo", bankinfo)
        add_text_parameter(command, "@type2", type2)
        add_text_parameter(command, "@ddate", ddate)
        ' Added even for the SQL variant that does not reference @end_sales, where the value is
        ' not used.
        add_text_parameter(command, "@end_sales", end_sales)
        add_text_parameter(command, "@description2", description2)
        add_text_parameter(command, "@sales_expenses", sales_expenses)
        add_text_parameter(command, "@expenseid", expenseid)
        add_text_parameter(command, "@expense_amount", expense_amount)
        add_text_parameter(command, "@total_qty", total_qty)
        add_text_parameter(command, "@totalpayable", totalpayable)
        add_text_parameter(command, "@totalpaid", totalpaid)
        add_text_parameter(command, "@balance", balance)
        add_text_parameter(command, "@expiry_date", expiry_date)
        add_text_parameter(command, "@note", note)
        add_text_parameter(command, "@start_date", start_date)
        add_text_parameter(command, "@client_name", client_name)
        add_text_parameter(command, "@time_in", time_in)
        add_text_parameter(command, "@time_out", time_out)
        add_text_parameter(command, "@time_out_date", time_out_date)
    End Sub

End Class
