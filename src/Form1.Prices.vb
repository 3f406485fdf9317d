' Moves sales, deletions, inventory and prices between the local database in strconnection and the
' remote one from connection_setting, prints POS invoices through a Crystal report, and lets an
' administrator wipe the system. The upload methods follow one pattern: a local procedure prepares
' rows, a select procedure streams them by SqlBulkCopy into a remote table, and later steps run
' only if the copy did not throw. After printing, the print methods set varinvoiceno or
' varinvoiceno2 to a sentinel and restart a background worker, so a later call that finds the
' sentinel only restarts the worker. The price workers pass each company id to their method
' through a field of their own, and ucn.Text identifies this terminal throughout. Most failures
' are swallowed or written to the console.
Imports System.Data.SqlClient
Imports System.IO.Directory
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Scratch logon for the report tables. Each print method reloads it from every table's
    ''' LogOnInfo, sets the server, database and report credentials, and applies it back, so its
    ''' value between calls has no meaning.
    ''' </summary>
    Private mylogin As CrystalDecisions.Shared.TableLogOnInfo


    ''' <summary>
    ''' Uploads in three steps for this terminal (ucn.Text) and the company in
    ''' varcompanyxid2_upload_deleted_sales. A local procedure runs first, so the select that feeds
    ''' the bulk copy sees its changes. The rows are then copied to the remote
    ''' arcadia_acct_invoice3_deleted. The second local procedure runs only after WriteToServer
    ''' returned, because any exception jumps to the empty Catch and skips it. A failure is
    ''' therefore silent and leaves the second procedure unrun.
    ''' </summary>
    Sub upload_deleted_sales()

        Try
            Dim conn As SqlConnection = New SqlConnection(strconnection)
            conn.Open()
            Dim cmd As SqlCommand = New SqlCommand("fileupload_UpdateArcadiaAcctInvoice3DeletedInternet", conn)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.AddWithValue("@ucn", ucn.Text)
            cmd.Parameters.AddWithValue("@companyxid", varcompanyxid2_upload_deleted_sales)
            cmd.ExecuteNonQuery()
            cmd.CommandTimeout = 0
            conn.Close()

            Dim connectionString As String = strconnection ' Replace with your connection string
            ' Open local connection
            Dim conn3 As SqlConnection = New SqlConnection(connectionString)
            conn3.Open()

            Dim cmd3 As SqlCommand = New SqlCommand("fileupload_SelectArcadiaAcctInvoice3Deleted", conn3)
            cmd3.CommandType = CommandType.StoredProcedure
            cmd3.Parameters.AddWithValue("@companyxid", varcompanyxid2_upload_deleted_sales)
            cmd3.Parameters.AddWithValue("@ucn", ucn.Text)
            ' Open remote connection
            Dim connectionString2 As String = connection_setting("remote-sql.example/remote_db")
            Dim conn2 As SqlConnection = New SqlConnection(connectionString2)
            conn2.Open()

            ' Begin the bulk copy operation
            Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(conn2)
                ' No ColumnMappings are set, so SqlBulkCopy matches source columns to destination
                ' columns by position. The column order returned by
                ' fileupload_SelectArcadiaAcctInvoice3Deleted must line up with
                ' arcadia_acct_invoice3_deleted.
                bulkCopy.DestinationTableName = "arcadia_acct_invoice3_deleted"

                ' Read from cmd3 and write to conn2
                Dim reader As SqlDataReader = cmd3.ExecuteReader()
                ' 0 sends all rows in one batch, which the server keeps whole or not at all.
                bulkCopy.BatchSize = 0
                bulkCopy.WriteToServer(reader)

                reader.Close()
                conn2.Close()
            End Using

            Dim conn4 As SqlConnection = New SqlConnection(strconnection)
            conn4.Open()
            Dim cmd4 As SqlCommand = New SqlCommand("fileupload_second_UpdateArcadiaAcctInvoice3DeletedInternet", conn4)
            cmd4.CommandType = CommandType.StoredProcedure
            cmd4.Parameters.AddWithValue("@companyxid", varcompanyxid2_upload_deleted_sales)
            cmd4.Parameters.AddWithValue("@ucn", ucn.Text)
            cmd4.ExecuteNonQuery()
            cmd4.CommandTimeout = 0

            conn4.Close()

            conn3.Close()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Prints the invoice held in varinvoiceno, marks it printed and hands control back to
    ''' printsave_backgroundworker. "Done" is the sentinel for nothing pending: when it is set,
    ''' nothing is printed and only the worker is restarted. IsBusy is checked first because
    ''' RunWorkerAsync throws on a worker that is still running. If printing or the update throws,
    ''' the empty Catch skips the sentinel and the restart, so varinvoiceno keeps its value and the
    ''' worker is not restarted from here.
    ''' </summary>
    Sub main_print_end()
        Try
            ''PRINTING SECTION BELOW !!!!
            If varinvoiceno = "Done" Then
                If printsave_backgroundworker.IsBusy Then
                Else
                    printsave_backgroundworker.RunWorkerAsync()
                End If

                Exit Sub
            End If

            crpt2 = New pos_invoice_main_80
            ' Every table in the report gets the same server, database and credentials from
            ' setting(), so the report connects there rather than with the logon stored in the
            ' report itself.
            For Each mytable In crpt2.Database.Tables
                mylogin = mytable.LogOnInfo
                mylogin.ConnectionInfo.DatabaseName = "tellerio_accounting"
                mylogin.ConnectionInfo.ServerName = "server2"
                mylogin.ConnectionInfo.Password = setting("report_password")
                mylogin.ConnectionInfo.UserID = setting("report_user")

                mytable.ApplyLogOnInfo(mylogin)

            Next mytable
            'flagged help please do not take it off

            crpt2.PrintToPrinter(1, True, 0, 0)

            ' The status update comes only after PrintToPrinter returned, so an invoice is marked
            ' printed only when the print call did not throw. If(..., "") sends an empty string in
            ' place of Nothing.
            Dim conn As SqlConnection = New SqlConnection(strconnection)
            conn.Open()
            Dim stm As String = "update arcadia_acct_invoice3  set printer_status ='printed' " & " where companyxid =@companyxid" & " and invoiceno =@invoiceno"
            Dim cmd As SqlCommand = New SqlCommand(stm, conn)
            cmd.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            cmd.Parameters.AddWithValue("@invoiceno", If(varinvoiceno, ""))
            cmd.ExecuteNonQuery()
            cmd.CommandTimeout = 0
            conn.Close()

            ' The sentinel is set only after the status update succeeded, so the next call
            ' restarts the worker instead of printing this invoice again.
            varinvoiceno = "Done"
            If printsave_backgroundworker.IsBusy Then
            Else
                printsave_backgroundworker.RunWorkerAsync()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stages one pending reprint for this terminal: the first row of arcadia_acct_invoice3_reprint
    ''' for the company with item '1', status 'Not Printed' and a printer column containing
    ''' ucn.Text. varinvoiceno2 is set to "Done2" before the query, so when nothing matches it stays
    ''' at the sentinel and main_print_end_reprint only restarts its worker. The printer test is a
    ''' substring match: with ucn.Text "T1", a printer value of "T1,T12" matches, and an empty
    ''' ucn.Text matches any non-null printer.
    ''' </summary>
    Sub main_print_reprint()
        Try
            ' CheckForIllegalCrossThreadCalls is a shared setting. Setting it to False switches
            ' off the cross-thread check for every control in the process, which lets background
            ' workers read ucn.Text and similar controls without an InvalidOperationException.
            System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
            varinvoiceno2 = "Done2"
            Dim conn4 As SqlConnection = New SqlConnection(strconnection)
            conn4.Open()
            Dim stm4 As String = "select * from arcadia_acct_invoice3_reprint " & "where companyxid =@companyxid AND item ='1' AND printer_status ='Not Printed' " & "AND printer Like '%' + @printer + '%' "
            Dim cmd4 As SqlCommand = New SqlCommand(stm4, conn4)
            cmd4.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            cmd4.Parameters.AddWithValue("@printer", ucn.Text)
            Dim Reader4 As SqlDataReader
            Reader4 = cmd4.ExecuteReader()
            cmd4.CommandTimeout = 0
            If Reader4.Read Then
                ' When a row matches, varinvoiceno2 takes its invoiceno here, and
                ' main_print_end_reprint prints that invoice instead of finding the sentinel.
                varinvoiceno2 = Reader4.Item("invoiceno")

                Dim conn5 As SqlConnection = New SqlConnection(strconnection)
                conn5.Open()
                ' The delete has no WHERE clause, so every row of arcadia_acct_invoice1, for all
                ' companies, is removed before the one invoice is copied in.
                Dim stm5 As String = "delete from Arcadia_acct_invoice1 "
                Dim cmd5 As SqlCommand = New SqlCommand(stm5, conn5)
                cmd5.ExecuteNonQuery()
                conn5.Close()

                Dim conn6 As SqlConnection = New SqlConnection(strconnection)
                conn6.Open()
                ' Columns are copied by position, and some are renamed or converted on the way:
                ' cal1 and cal2 come from balance and nationality cast to money, mainsn from sn,
                ' and picture from totalpaid. The same company, invoice, status and printer filter
                ' as the lookup limits the copy to this invoice's pending rows. ExecuteReader
                ' still runs the INSERT when it is called.
                Dim stm6 As String = "insert into arcadia_acct_invoice1 (cal1,cal2,total_qty,companyxid,companyx,companyxgroup,inventory,mainsn2,mainsn,contactperson,incomedescription," &
                                    "description2,otherinvoicenumber,incomeaccount,account_type,account_description,account_no,balance,expatriates,subfileno,last_item,last_title,last_dgroup,clientcode," &
                                    "users,dgroup,title,type2,item,unitqty,description,unitprice,tax,incometype,groupname,amount,end_sales,officer,subtotal,totalvat,totalpayable,amountinwords,invoicenote,previousbalance,invoiceno,companyname,companyaddress,clientname,clientaddress,unittotal,vat,type,picture,othernote,tin,bankinfo) " &
                                    "select CAST(balance AS money),CAST(nationality AS money),total_qty,companyxid,companyx,companyxgroup,inventory,mainsn2,sn,contactperson,incomedescription,description2,otherinvoicenumber,incomeaccount,account_type,account_description,account_no,balance,expatriates,subfileno,last_item,last_title,last_dgroup,clientcode," &
                                    "users,dgroup,title,type2,item,unitqty,description,unitprice,tax,incometype,groupname,amount,end_sales,officer,subtotal,totalvat,totalpayable,amountinwords,invoicenote,previousbalance,invoiceno,companyname,companyaddress,clientname,clientaddress,unittotal,vat,type,totalpaid,othernote,tin,bankinfo from arcadia_acct_invoice3_reprint where companyxid =@companyxid and invoiceno =@invoiceno and printer_status ='Not Printed' " & "and printer Like '%' + @printer + '%'  "
                Dim cmd6 As SqlCommand = New SqlCommand(stm6, conn6)
                cmd6.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cmd6.Parameters.AddWithValue("@invoiceno", If(varinvoiceno2, ""))
                cmd6.Parameters.AddWithValue("@printer", ucn.Text)
                Dim Reader6 As SqlDataReader
                Reader6 = cmd6.ExecuteReader()
                cmd6.CommandTimeout = 0
                conn6.Close()

                Dim conn7 As SqlConnection = New SqlConnection(strconnection)
                conn7.Open()
                ' The text cal2 ='" & 0 & "' builds the literal cal2 ='0', so the money value
                ' copied from nationality a moment earlier is overwritten with 0 in every row of
                ' the company. The company name, address and telephone come from varcompanyxb,
                ' varaddressb and varphoneb, and officer comes from companyxid4.Text.
                Dim stm7 As String = "update arcadia_acct_invoice1  set    " &
                    "company_telephone =@company_telephone,companyaddress =@companyaddress,companyname =@companyname,cal2 ='" & 0 & "',officer =@officer where companyxid =@companyxid"
                Dim cmd7 As SqlCommand = New SqlCommand(stm7, conn7)
                cmd7.Parameters.AddWithValue("@company_telephone", If(varphoneb, ""))
                cmd7.Parameters.AddWithValue("@companyaddress", If(varaddressb, ""))
                cmd7.Parameters.AddWithValue("@companyname", If(varcompanyxb, ""))
                cmd7.Parameters.AddWithValue("@officer", companyxid4.Text)
                cmd7.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cmd7.ExecuteNonQuery()
                cmd7.CommandTimeout = 0
                conn7.Close()

                ' This clears invoiceno, not varinvoiceno2, which must keep the staged number for
                ' main_print_end_reprint.
                invoiceno = ""
            End If

            conn4.Close()


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Second half of the reprint cycle, run after main_print_reprint. With varinvoiceno2 at
    ''' "Done2" it only restarts printsave_reprint_backgroundworker. Otherwise it prints
    ''' pos_invoice_main_80 with the same logon as main_print_end, marks the reprint rows of
    ''' varinvoiceno2, deletes the company's printed reprint rows and sets the sentinel again. A
    ''' throw at any step skips the rest, including the restart.
    ''' </summary>
    Sub main_print_end_reprint()
        Try
            ''PRINTING SECTION BELOW !!!!
            If varinvoiceno2 = "Done2" Then
                If printsave_reprint_backgroundworker.IsBusy Then
                Else
                    printsave_reprint_backgroundworker.RunWorkerAsync()
                End If
                Exit Sub
            End If
            crpt2 = New pos_invoice_main_80
            For Each mytable In crpt2.Database.Tables
                mylogin = mytable.LogOnInfo
                mylogin.ConnectionInfo.DatabaseName = "tellerio_accounting"
                mylogin.ConnectionInfo.ServerName = "server2"
                mylogin.ConnectionInfo.Password = setting("report_password")
                mylogin.ConnectionInfo.UserID = setting("report_user")

                mytable.ApplyLogOnInfo(mylogin)

            Next mytable
            ' This prints one collated copy, and start and end page 0 print every page of the
            ' report.
            crpt2.PrintToPrinter(1, True, 0, 0)

            'flagged help please do not take it off
            Dim conn6 As SqlConnection = New SqlConnection(strconnection)
            conn6.Open()
            ' Marks the rows of the invoice just printed, and no other, so the other pending
            ' reprints are printed on later passes. Whether it also matches rows stored as 'Not
            ' Printed' depends on the column collation: a case-insensitive one matches both
            ' spellings.
            Dim stm6 As String = "update arcadia_acct_invoice3_reprint  set printer_status ='printed' " & " where companyxid =@companyxid and invoiceno =@invoiceno and printer_status ='not printed'"
            Dim cmd6 As SqlCommand = New SqlCommand(stm6, conn6)
            cmd6.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            cmd6.Parameters.AddWithValue("@invoiceno", If(varinvoiceno2, ""))
            cmd6.ExecuteNonQuery()
            cmd6.CommandTimeout = 0
            conn6.Close()

            Dim conn7 As SqlConnection = New SqlConnection(strconnection)
            conn7.Open()
            ' This company's printed rows are deleted.
            Dim stm7 As String = "delete from arcadia_acct_invoice3_reprint where companyxid =@companyxid and printer_status ='printed'"
            Dim cmd7 As SqlCommand = New SqlCommand(stm7, conn7)
            cmd7.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            cmd7.ExecuteNonQuery()
            cmd7.CommandTimeout = 0
            conn7.Dispose()

            varinvoiceno2 = "Done2"
            If printsave_reprint_backgroundworker.IsBusy Then
            Else
                printsave_reprint_backgroundworker.RunWorkerAsync()
            End If



        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Runs downloadsales_main and then downloadsales_main_print on the worker thread, in that
    ''' order. If the first throws, the second is skipped.
    ''' </summary>
    Private Sub printer_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles printer.DoWork
        Try
            System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

            downloadsales_main()
            downloadsales_main_print()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Wipes the system after an administrator check. The password in txtpassword must match the
    ''' row with username 'Administrator' for the company in varcompanyxid2, and the user must
    ''' answer Yes to three identical prompts in a row; any No stops with no change. The seven
    ''' background workers are asked to cancel first, then the delete_all procedure runs. Any
    ''' exception shows one generic error message.
    ''' </summary>
    Private Sub Button7_Click_4(sender As Object, e As EventArgs) Handles Button7.Click
        Try
            Dim conn As SqlConnection = New SqlConnection(strconnection)
            conn.Open()
            Dim stm As String = "select * from password where companyxid =@companyxid and username ='Administrator' and password=@password"
            Dim cmd As SqlCommand = New SqlCommand(stm, conn)
            cmd.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            cmd.Parameters.AddWithValue("@password", txtpassword.Text)

            Dim Reader As SqlDataReader
            Reader = cmd.ExecuteReader()
            If Reader.Read Then

                Dim resultAdmin As DialogResult
                resultAdmin = MsgBox("Do you want to empty all records on this system", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Duplicate Records")
                If resultAdmin = DialogResult.Yes Then

                    Dim resultAdmin3 As DialogResult
                    resultAdmin3 = MsgBox("Do you want to empty all records on this system", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Duplicate Records")
                    If resultAdmin3 = DialogResult.Yes Then

                        Dim resultAdmin4 As DialogResult
                        resultAdmin4 = MsgBox("Do you want to empty all records on this system", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Duplicate Records")
                        If resultAdmin4 = DialogResult.Yes Then

                            ' CancelAsync only sets CancellationPending and returns at once,
                            ' without waiting, so delete_all can run while a worker is still
                            ' finishing its pass. Each worker needs WorkerSupportsCancellation
                            ' set, since CancelAsync throws otherwise; the Catch would then show
                            ' the error message and delete_all would not run.
                            printsave_backgroundworker.CancelAsync()

                            upload_inventory_summary.CancelAsync()

                            download_inventory.CancelAsync()

                            company_info_upload.CancelAsync()

                            Upload_user.CancelAsync()

                            download_new_stock.CancelAsync()

                            download_sales.CancelAsync()


                            Using sqlConnection1 As New SqlConnection(strconnection)
                                sqlConnection1.Open()
                                Using sqlCommand1 As New SqlCommand("delete_all", sqlConnection1)
                                    sqlCommand1.CommandType = System.Data.CommandType.StoredProcedure
                                    sqlCommand1.ExecuteNonQuery()
                                    sqlCommand1.CommandTimeout = 0
                                    sqlConnection1.Close()
                                End Using
                            End Using

                            MsgBox("SQL querry executed successfuly")
                        Else
                        End If
                    Else
                    End If

                Else
                End If
            Else
            End If


        Catch ex As Exception
            MsgBox("Error running transactions, please try again")
        End Try
    End Sub

    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        Panel12.Visible = False
    End Sub

    ''' <summary>
    ''' Shows set_file and Panel12. Button8 hides Panel12 again, but set_file stays visible.
    ''' </summary>
    Private Sub DeleteEntireRecordOnThisSystemToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteEntireRecordOnThisSystemToolStripMenuItem.Click
        set_file.Visible = True
        Panel12.Visible = True
    End Sub

    ''' <summary>
    ''' Runs first_price_upload for varcompanyxid2, varcompanyxid3 and varcompanyxid4 in that order,
    ''' skipping empty ones. The id reaches first_price_upload through the field
    ''' varcompanyxid2_changeprice1, so it must be set before each call. change_price2 uses its own
    ''' field, so the two workers do not overwrite each other's id. In VB a string that is Nothing
    ''' compares equal to "", so unset ids are skipped too.
    ''' </summary>
    Private Sub change_price_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles change_price.DoWork

        Try

            For i = 1 To 3
                If i = 1 Then
                    varcompanyxid2_changeprice1 = varcompanyxid2
                    If varcompanyxid2_changeprice1 = "" Then
                    Else
                        first_price_upload()
                    End If
                End If
                If i = 2 Then
                    varcompanyxid2_changeprice1 = varcompanyxid3
                    If varcompanyxid2_changeprice1 = "" Then
                    Else
                        first_price_upload()
                    End If
                End If
                If i = 3 Then
                    varcompanyxid2_changeprice1 = varcompanyxid4
                    If varcompanyxid2_changeprice1 = "" Then
                    Else
                        first_price_upload()
                    End If
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Restarts as soon as a pass ends, so price uploads repeat for as long as chprice is ticked,
    ''' with no pause between passes. IsBusy is already false here, so RunWorkerAsync does not throw.
    ''' </summary>
    Private Sub change_price_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles change_price.RunWorkerCompleted
        Try
            If chprice.Checked Then change_price.RunWorkerAsync()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same loop as change_price_DoWork, calling download_newprice with the id passed through
    ''' varcompanyxid2_changeprice2.
    ''' </summary>
    Private Sub change_price2_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles change_price2.DoWork

        Try

            For i = 1 To 3
                If i = 1 Then
                    varcompanyxid2_changeprice2 = varcompanyxid2
                    If varcompanyxid2_changeprice2 = "" Then
                    Else
                        download_newprice()
                    End If
                End If
                If i = 2 Then
                    varcompanyxid2_changeprice2 = varcompanyxid3
                    If varcompanyxid2_changeprice2 = "" Then
                    Else
                        download_newprice()
                    End If
                End If
                If i = 3 Then
                    varcompanyxid2_changeprice2 = varcompanyxid4
                    If varcompanyxid2_changeprice2 = "" Then
                    Else
                        download_newprice()
                    End If
                End If
            Next

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Restarts immediately while chprice2 is ticked, as change_price does.
    ''' </summary>
    Private Sub change_price2_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles change_price2.RunWorkerCompleted
        Try
            If chprice2.Checked Then change_price2.RunWorkerAsync()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sends one changed price to the remote database per call. GetUpdatedPrices fills a table for
    ''' the trimmed company id, and only its first row is used, so with three changed items waiting,
    ''' one pass of change_price handles one item per company. The local procedure
    ''' fileupload_UpdatePrice_inhouse runs before the remote UpdatePrice. If the remote call fails,
    ''' the local step has already happened and the error is only written to the console. The
    ''' description is kept in the form field specificDescription2.
    ''' </summary>
    Sub first_price_upload()
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
        Try
            Try
                ' Step 1: Fetch new descriptions and prices from the local database
                Dim newData As New DataTable()

                Using localConnection As New SqlConnection(strconnection)
                    localConnection.Open()
                    Using localCommand As New SqlCommand("GetUpdatedPrices", localConnection)
                        localCommand.CommandType = CommandType.StoredProcedure
                        localCommand.Parameters.AddWithValue("@companyxid", varcompanyxid2_changeprice1.Trim)
                        Using localAdapter As New SqlDataAdapter(localCommand)
                            localAdapter.Fill(newData)
                        End Using
                    End Using
                End Using

                ' Check if new data is available
                If newData.Rows.Count > 0 Then
                    ' Step 2: Extract specific description and corresponding price

                    specificDescription2 = newData.Rows(0)("description2").ToString.Trim

                    ' Now, get the corresponding price for the specific description
                    Dim correspondingPrice As String = newData.Rows(0)("price").ToString.Trim
                    Dim conn6 As SqlConnection = New SqlConnection(strconnection)
                    conn6.Open()
                    Dim cmd6 As SqlCommand = New SqlCommand("fileupload_UpdatePrice_inhouse", conn6)
                    cmd6.CommandType = CommandType.StoredProcedure

                    ' AddWithValue receives SqlDbType.VarChar as its value, but .Value is then
                    ' overwritten, so the value sent is ucn.Text; the same holds for the two lines
                    ' below.
                    cmd6.Parameters.AddWithValue("@ucn", SqlDbType.VarChar).Value = ucn.Text
                    cmd6.Parameters.AddWithValue("@companyxid", SqlDbType.VarChar).Value = varcompanyxid2_changeprice1.Trim
                    cmd6.Parameters.AddWithValue("@description2", SqlDbType.VarChar).Value = specificDescription2
                    cmd6.ExecuteNonQuery()
                    cmd6.CommandTimeout = 0
                    conn6.Close()

                    ' Step 4: Update the price in the remote database
                    Using remoteConnection As New SqlConnection(connection_setting("remote-sql.example/remote_db"))
                        remoteConnection.Open()
                        Using remoteCommand As New SqlCommand("UpdatePrice", remoteConnection)
                            remoteCommand.CommandType = CommandType.StoredProcedure
                            remoteCommand.Parameters.AddWithValue("@Description2", specificDescription2)
                            ' The price is sent as the trimmed string read from the table, and SQL
                            ' Server converts it to the procedure's parameter type.
                            remoteCommand.Parameters.AddWithValue("@Price", correspondingPrice)
                            remoteCommand.Parameters.AddWithValue("@Companyxid", varcompanyxid2_changeprice1.Trim)
                            remoteCommand.Parameters.AddWithValue("@ucn", ucn.Text)


                            remoteCommand.ExecuteNonQuery()
                            remoteCommand.CommandTimeout = 0
                        End Using
                    End Using

                    Console.WriteLine($"Price for '{specificDescription2}' synchronized successfully!")
                Else
                    Console.WriteLine("No data available from the local database to update.")
                End If

            Catch ex As Exception
                Console.WriteLine("An error occurred: " & ex.Message)
            End Try
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' The download half of first_price_upload: the company's prices that UpdatePrice changed online
    ''' and this terminal has not taken yet are set on the local chart, leaving its pricechange mark
    ''' alone so GetUpdatedPrices does not send them back, then this terminal's code is added to the
    ''' online row. Errors are written to the console and the method returns.
    ''' </summary>
    Sub download_newprice()
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
        Try
            Dim newData As New DataTable()
            Using remoteConnection As New SqlConnection(connection_setting("remote-sql.example/remote_db"))
                remoteConnection.Open()
                ' A row is fetched when this terminal's code is not yet a whole word of
                ' pricechange, and spaces on both sides make the match whole-word. With
                ' pricechange "T1 T12" and ucn "T1", ' T1 T12 ' is LIKE '% T1 %', so the row is
                ' skipped; ucn "T2" does not match, so the row is fetched. Rows with NULL
                ' pricechange are always fetched, and with an empty ucn only those are.
                Using remoteCommand As New SqlCommand("select * from payroll_accountchart_accountid where companyxid =@companyxid and ((' ' + pricechange + ' ' NOT LIKE '% ' + @ucn + ' %' AND @ucn <> '') OR pricechange IS NULL)", remoteConnection)
                    remoteCommand.Parameters.AddWithValue("@companyxid", varcompanyxid2_changeprice2.Trim)
                    remoteCommand.Parameters.AddWithValue("@ucn", ucn.Text)
                    Using remoteAdapter As New SqlDataAdapter(remoteCommand)
                        remoteAdapter.Fill(newData)
                    End Using
                End Using

                ' The remote connection stays open for the loop, which works because Fill has
                ' already closed its reader. Each row first updates every local row with the same
                ' company and description2, possibly none, and only then writes the remote mark.
                ' If the local update throws, the Catch ends the loop with that row unmarked, so
                ' it is fetched again on the next pass; rows handled before it stay marked.
                For Each row As DataRow In newData.Rows
                    Using localConnection As New SqlConnection(strconnection)
                        localConnection.Open()
                        Using localCommand As New SqlCommand("update payroll_accountchart_accountid set price=@price where companyxid =@companyxid and description2=@description2", localConnection)
                            localCommand.Parameters.AddWithValue("@price", row("price").ToString.Trim)
                            localCommand.Parameters.AddWithValue("@companyxid", varcompanyxid2_changeprice2.Trim)
                            localCommand.Parameters.AddWithValue("@description2", row("description2").ToString.Trim)
                            localCommand.ExecuteNonQuery()
                        End Using
                    End Using

                    Using remoteCommand As New SqlCommand("update payroll_accountchart_accountid set pricechange=@pricechange where sn =@sn", remoteConnection)
                        ' Appends a space and this terminal's code. A NULL pricechange reads as ""
                        ' through ToString, so for ucn "T2" it becomes " T2", which the padded
                        ' LIKE above still matches as a whole word.
                        remoteCommand.Parameters.AddWithValue("@pricechange", row("pricechange").ToString & " " & ucn.Text)
                        remoteCommand.Parameters.AddWithValue("@sn", row("sn"))
                        remoteCommand.ExecuteNonQuery()
                    End Using
                Next
            End Using
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Uploads the chart rows of the company in varcompanyxid2_first_upload_inventory_method. A
    ''' local procedure prepares them, and fileupload_SelectPayrollAccount streams them by
    ''' SqlBulkCopy into the remote payroll_accountchart_accountid. The remote
    ''' proc_updateweb_from_windows_upload then runs, followed locally by
    ''' fileupload_UpdateInternetStatus and merge_inventory. Each step runs only if the ones before
    ''' it did not throw, and a failure is swallowed by the empty Catch.
    ''' </summary>
    Sub first_upload_inventory_method()
        Try
            System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

            Dim conn6 As SqlConnection = New SqlConnection(strconnection)
            conn6.Open()
            Dim cmd6 As SqlCommand = New SqlCommand("fileupload_UpdatePayrollAccount", conn6)

            cmd6.CommandType = CommandType.StoredProcedure
            cmd6.Parameters.AddWithValue("@ucn", SqlDbType.VarChar).Value = ucn.Text
            cmd6.Parameters.AddWithValue("@companyxid", SqlDbType.VarChar).Value = varcompanyxid2_first_upload_inventory_method.Trim
            cmd6.ExecuteNonQuery()
            cmd6.CommandTimeout = 0
            conn6.Close()

            Dim connectionString As String = strconnection ' Replace with your connection string
            ' Open local connection
            Dim conn3 As SqlConnection = New SqlConnection(connectionString)
            conn3.Open()

            Dim cmd3 As SqlCommand = New SqlCommand("fileupload_SelectPayrollAccount", conn3)
            cmd3.CommandType = CommandType.StoredProcedure
            cmd3.Parameters.AddWithValue("@companyxid", SqlDbType.VarChar).Value = varcompanyxid2_first_upload_inventory_method
            cmd3.Parameters.AddWithValue("@ucn", SqlDbType.VarChar).Value = ucn.Text
            ' Open remote connection
            Dim connectionString2 As String = connection_setting("remote-sql.example/remote_db")
            Dim conn2 As SqlConnection = New SqlConnection(connectionString2)
            conn2.Open()

            ' Begin the bulk copy operation
            Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(conn2)
                ' No ColumnMappings are set, so columns map by position, and the select
                ' procedure's column order must match the remote table.
                bulkCopy.DestinationTableName = "payroll_accountchart_accountid"

                ' Read from cmd3 and write to conn2
                Dim reader As SqlDataReader = cmd3.ExecuteReader()
                ' All rows go in one batch, which the server keeps whole or not at all.
                bulkCopy.BatchSize = 0
                bulkCopy.WriteToServer(reader)

                reader.Close()
                conn2.Close()
            End Using

            Using connection As New SqlConnection(connection_setting("remote-sql.example/remote_db"))
                connection.Open()
                Dim command As New SqlCommand("proc_updateweb_from_windows_upload", connection)
                command.CommandType = CommandType.StoredProcedure
                ' The code sent is ucn.Text with "que_record" appended, for example "T2que_record"
                ' for ucn "T2".
                command.Parameters.Add("@ucn", SqlDbType.VarChar).Value = ucn.Text + "que_record".Trim
                command.Parameters.Add("@companyxid2", SqlDbType.VarChar).Value = varcompanyxid2_first_upload_inventory_method.Trim

                Dim AnnulledRows As Integer = command.ExecuteNonQuery
                connection.Close()
            End Using


            Dim conn8 As SqlConnection = New SqlConnection(strconnection)
            conn8.Open()
            Dim cmd8 As SqlCommand = New SqlCommand("fileupload_UpdateInternetStatus", conn8)
            cmd8.CommandType = CommandType.StoredProcedure
            cmd8.Parameters.AddWithValue("@companyxid", SqlDbType.VarChar).Value = varcompanyxid2_first_upload_inventory_method
            cmd8.Parameters.AddWithValue("@ucn", SqlDbType.VarChar).Value = ucn.Text
            cmd8.ExecuteNonQuery()
            cmd8.CommandTimeout = 0
            conn8.Close()


            Using connection As New SqlConnection(strconnection)
                connection.Open()
                ' merge_inventory is called with no parameters, so nothing from this method tells
                ' it which company or terminal to work on. It runs last, after the remote upload
                ' and the status update.
                Dim comm As New SqlCommand("merge_inventory", connection)
                comm.CommandType = CommandType.StoredProcedure
                Dim AnnulledRows As Integer = comm.ExecuteNonQuery
                connection.Close()
            End Using

        Catch ex As Exception

        End Try

    End Sub


End Class
