' Moves data between the local database (strconnection) and the cloud database from
' connection_setting, in passes driven mostly by BackgroundWorkers whose completed handlers start
' them again. A pass runs stored procedures that prepare rows on one side, streams a query's rows
' to the other side with SqlBulkCopy, and then runs procedures that record the result. The passes
' share state through form fields. A DoWork loop sets a company id field and then calls the sub
' that reads it, forglobalucn carries the cloud "internet" value between steps, and the ucn text
' box keys every query. set_update marks local rows in batches of 100 until none are left, then
' closes the application. Every method here has an empty Catch, so a failed step silently ends
' that call.
Imports System.ComponentModel

Imports System.Data.SqlClient

Imports System.Net.Mail
Imports System.ComponentModel.Design

Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Windows

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


#Region "download arcadia"


    ''' <summary>
    ''' Runs one download pass for varcompanyxid2, keyed by the ucn box. It runs a local preparation
    ''' procedure, looks up the ucn's internet value on the cloud, runs cloud procedures before and
    ''' after a bulk copy of matching payroll_accountchart_accountid rows into the local merge
    ''' table, and ends with a local procedure. Everything after the lookup runs only when
    ''' searchfordownload returns a row; with no row, only the first local procedure has run.
    ''' </summary>
    Public Sub first_download_bulk()

        ' This is set process-wide, so this method can read ucn.Text off the UI thread without the
        ' cross-thread InvalidOperationException.
        Control.CheckForIllegalCrossThreadCalls = False
        ' Closed in Finally, so a step that throws leaves none of them open.
        Dim conn, conn2, SQLConnection1 As SqlConnection
        Try

            ' Runs before the cloud search, on its own connection, which Using disposes even if
            ' the procedure throws.
            Using MyConn As New SqlConnection(strconnection)
                MyConn.Open()
                'Define your stored proc
                Dim cmd As New SqlCommand("proc_updateweb_from_windows_inhouse", MyConn)
                'Define the stored procedure
                cmd.CommandType = CommandType.StoredProcedure
                Dim value As Integer = cmd.ExecuteNonQuery
                MyConn.Close()
            End Using

            ' conn keeps its reader open until the If block ends, and a connection with an open
            ' reader cannot run other commands, so each later step opens its own connection.
            conn = New SqlConnection(connection_setting("SQL5109.site4now.net/<database>"))
            Dim cmd2 As New SqlCommand("searchfordownload", conn)
            cmd2.CommandType = CommandType.StoredProcedure
            cmd2.Parameters.Add("@companyxidx", SqlDbType.VarChar).Value = varcompanyxid2.Trim
            cmd2.Parameters.Add("@ucn", SqlDbType.VarChar).Value = ucn.Text.Trim
            conn.Open()
            Dim reader As SqlDataReader = cmd2.ExecuteReader
            ' Only the first row is read; with no row the whole cloud exchange is skipped.
            If reader.Read Then

                ' On a null internet column the field keeps its earlier value; after a completed
                ' pass that value is the empty string, which the next step turns into a dash.
                If IsDBNull(reader("internet")) Then
                Else
                    forglobalucn = reader("internet")
                End If
                'end search
                'get the parameters
                'first put into the db for search


                Using MyConn As New SqlConnection(connection_setting("SQL5109.site4now.net/<database>"))
                    'Define your stored proc
                    MyConn.Open()
                    Dim cmd3 As New SqlCommand("proc_updateweb_from_windows", MyConn)
                    'Define the stored procedure
                    cmd3.CommandType = CommandType.StoredProcedure
                    cmd3.Parameters.Add("@companyxid2", SqlDbType.VarChar).Value = varcompanyxid2.Trim
                    ' An empty value reaches the procedure as "-". The dash then stays in
                    ' forglobalucn until the reset at the end of the pass.
                    If forglobalucn = "" Then
                        forglobalucn = "-"
                    End If

                    cmd3.Parameters.Add("@forglobalucn", SqlDbType.VarChar).Value = forglobalucn

                    cmd3.Parameters.Add("@ucn_single", SqlDbType.VarChar).Value = ucn.Text.Trim

                    Dim value2 As Integer = cmd3.ExecuteNonQuery
                    MyConn.Close()
                End Using

                'bulkupload
                conn2 = New SqlConnection(connection_setting("SQL5109.site4now.net/<database>"))
                conn2.Open()
                ' Rows are picked by company and by fileupload1 matching the ucn box text, read on
                ' conn2, while the copy writes through a separate local connection.
                Dim strsql As String = "SELECT  * FROM payroll_accountchart_accountid where companyxid = @companyxid and  fileupload1 = @fileupload1"
                Dim cmd4 As SqlCommand = New SqlCommand(strsql, conn2)
                cmd4.Parameters.Add("@companyxid", SqlDbType.VarChar).Value = varcompanyxid2
                cmd4.Parameters.Add("@fileupload1", SqlDbType.VarChar).Value = ucn.Text
                Dim myReader4 As SqlDataReader


                SQLConnection1 = New SqlConnection(strconnection)
                SQLConnection1.Open()

                ' Streams the reader straight into the local merge table, sending every 100 rows
                ' as one batch. No ColumnMappings are set, so source columns map to destination
                ' columns by position.
                Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(SQLConnection1)
                    bulkCopy.DestinationTableName = "payroll_accountchart_accountid_merge2"
                    myReader4 = cmd4.ExecuteReader()

                    bulkCopy.BatchSize = 100
                    bulkCopy.WriteToServer(myReader4)

                    myReader4.Close()
                    SQLConnection1.Close()

                End Using

                conn2.Close()

                ' Runs only after the copy has written all matching rows locally and its
                ' connections are closed.
                Using MyConn As New SqlConnection(connection_setting("SQL5109.site4now.net/<database>"))
                    'Define your stored proc
                    MyConn.Open()
                    Dim cmd3 As New SqlCommand("proc_updateweb_from_windows2", MyConn)
                    'Define the stored procedure
                    cmd3.CommandType = CommandType.StoredProcedure

                    cmd3.Parameters.Add("@ucn", SqlDbType.VarChar).Value = ucn.Text.Trim
                    cmd3.Parameters.Add("@companyxid2", SqlDbType.VarChar).Value = varcompanyxid2.Trim
                    Dim value2 As Integer = cmd3.ExecuteNonQuery
                    MyConn.Close()
                End Using


                ' This is the last step, on the local side, after both cloud procedures.
                Using MyConn As New SqlConnection(strconnection)
                    'Define your stored proc
                    MyConn.Open()
                    Dim cmd5 As New SqlCommand("proc_updateweb_from_windows_inhouse2", MyConn)
                    'Define the stored procedure
                    cmd5.CommandType = CommandType.StoredProcedure
                    cmd5.Parameters.Add("@companyxid2", SqlDbType.VarChar).Value = varcompanyxid2.Trim
                    cmd5.Parameters.Add("@ucn", SqlDbType.VarChar).Value = ucn.Text.Trim
                    Dim value As Integer = cmd5.ExecuteNonQuery
                    MyConn.Close()
                End Using

                ' Cleared so the next pass starts empty; a pass that throws before this point
                ' leaves the last value in place.
                forglobalucn = "" 'reset the global ucn
            End If

            conn.Close()

        Catch ex As Exception

        Finally
            dispose_connections(conn, conn2, SQLConnection1)
        End Try

    End Sub

#End Region
#Region "set update"
    ''' <summary>
    ''' Restarts the worker as soon as it finishes, with no condition, so its pass repeats
    ''' indefinitely. RunWorkerAsync throws if the worker is still busy, and the empty Catch absorbs
    ''' that.
    ''' </summary>
    Private Sub first_upload_inventory_bw_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles first_upload_inventory_bw.RunWorkerCompleted
        Try
            first_upload_inventory_bw.RunWorkerAsync()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Marks rows as sent in three local tables for varcompanyxid2, at most 100 rows per table per
    ''' call. It closes the application once a call finds nothing left to mark. A running total of
    ''' pending rows across the three tables decides both each marking step and the exit.
    ''' </summary>
    Sub set_update()
        Try
            Dim totalcount_debt As Double
            totalcount_debt = 0
            Dim cnn2 As New SqlConnection(strconnection)

            cnn2.Open()
            ' Counts rows whose internet column is anything but 'update', nulls included, because
            ' a plain <> comparison is never true for null.
            Dim strsql2 As String = "select count(companyxid) as counter from payroll_accountchart_accountid where (internet <>'update' OR internet IS NULL) and companyxid = @companyxid"
            Dim cmd As SqlCommand = New SqlCommand(strsql2, cnn2)
            ' A Nothing company id is sent as an empty string rather than as a missing value.
            cmd.Parameters.Add("@companyxid", SqlDbType.VarChar).Value = If(varcompanyxid2, "")
            Dim myReader As SqlDataReader
            myReader = cmd.ExecuteReader()

            If myReader.Read Then
                ' Adds to the running total rather than replacing it, so the later tables' checks
                ' see the sum so far.
                totalcount_debt = totalcount_debt + myReader("counter") 'get the number to be updated
                ' Example: table counts of 250, 0 and 30 give running totals 250, 250 and 280. All
                ' three updates run, the second matching nothing, and 100 and 30 rows are marked.
                ' The final 280 keeps the application open.
                If totalcount_debt > 0 Then
                    'start
                    Using MyConn7 As New SqlConnection(strconnection)
                        'Define your stored proc
                        MyConn7.Open()
                        ' TOP(100) caps each call at 100 rows per table, so a large backlog is
                        ' worked off over repeated calls from BackgroundWorker3.
                        Using cmd_mark_update As New SqlCommand("update top(100) payroll_accountchart_accountid set internet = 'update' where companyxid = @companyxid and (internet <>'update' OR internet IS NULL)", MyConn7)
                            cmd_mark_update.Parameters.Add("@companyxid", SqlDbType.VarChar).Value = If(varcompanyxid2, "")

                            ' Zero removes the command timeout, so a slow update waits instead of
                            ' failing.
                            cmd_mark_update.CommandTimeout = 0
                            cmd_mark_update.ExecuteNonQuery()
                            MyConn7.Close()

                        End Using
                        'end
                    End Using
                End If

            End If
            cnn2.Close()

            ' invoice purchase
            Dim cnn4 As New SqlConnection(strconnection)
            cnn4.Open()
            Dim strsql3 As String = "select count(companyxid) as counter from arcadia_acct_invoice3 where (internet <>'update' OR internet IS NULL) and companyxid = @companyxid"
            Dim cmd3 As SqlCommand = New SqlCommand(strsql3, cnn4)
            cmd3.Parameters.Add("@companyxid", SqlDbType.VarChar).Value = If(varcompanyxid2, "")
            Dim myReader3 As SqlDataReader
            myReader3 = cmd3.ExecuteReader()

            If myReader3.Read Then
                totalcount_debt = totalcount_debt + myReader3("counter") 'get the number to be updated
                ' Because the total is cumulative, this update also runs when only the payroll
                ' table had pending rows; it then matches no rows.
                If totalcount_debt > 0 Then
                    'start
                    Using MyConn7 As New SqlConnection(strconnection)
                        'Define your stored proc
                        MyConn7.Open()
                        Using cmd_mark_update As New SqlCommand("update top(100) arcadia_acct_invoice3 set internet = 'update' where companyxid = @companyxid and (internet <>'update' OR internet IS NULL)", MyConn7)
                            cmd_mark_update.Parameters.Add("@companyxid", SqlDbType.VarChar).Value = If(varcompanyxid2, "")

                            cmd_mark_update.CommandTimeout = 0
                            cmd_mark_update.ExecuteNonQuery()
                            MyConn7.Close()

                        End Using
                        'end
                    End Using
                End If

            End If
            cnn4.Close()

            ' end invoice purchase 

            ' invoice stock
            Dim cnn As New SqlConnection(strconnection)
            cnn.Open()
            Dim strsql As String = "select count(companyxid) as counter from arcadia_acct_invoice3_stock where (internet <>'update' OR internet IS NULL) and companyxid = @companyxid"
            Dim cmd0 As SqlCommand = New SqlCommand(strsql, cnn)
            cmd0.Parameters.Add("@companyxid", SqlDbType.VarChar).Value = If(varcompanyxid2, "")
            Dim myReader0 As SqlDataReader
            myReader0 = cmd0.ExecuteReader()

            If myReader0.Read Then
                totalcount_debt = totalcount_debt + myReader0("counter") 'get the number to be updated
                If totalcount_debt > 0 Then
                    'start
                    Using MyConn7 As New SqlConnection(strconnection)
                        'Define your stored proc
                        MyConn7.Open()
                        Using cmd_mark_update As New SqlCommand("update top(100) arcadia_acct_invoice3_stock set internet = 'update' where companyxid = @companyxid and (internet <>'update' OR internet IS NULL)", MyConn7)
                            cmd_mark_update.Parameters.Add("@companyxid", SqlDbType.VarChar).Value = If(varcompanyxid2, "")

                            cmd_mark_update.CommandTimeout = 0
                            cmd_mark_update.ExecuteNonQuery()
                            MyConn7.Close()

                        End Using
                        'end
                    End Using
                End If

            End If
            cnn.Close()

            ' end invoice stock

            'just to check if finished
            If totalcount_debt < 1 Then
                ' Counts are taken before marking, so the call that marks the last rows still sees
                ' a positive total. With 50 pending rows, one call marks them all, and the
                ' following call finds 0, shows this message and exits.
                MsgBox("record updated")
                Application.Exit()
                Exit Sub
            End If

        Catch ex As Exception

        End Try
    End Sub

#End Region
#Region "start searching"

    ''' <summary>
    ''' Restarts the marking pass without condition; the loop ends only when set_update calls
    ''' Application.Exit.
    ''' </summary>
    Private Sub BackgroundWorker3_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker3.RunWorkerCompleted
        Try
            BackgroundWorker3.RunWorkerAsync()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BackgroundWorker3_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker3.DoWork
        Try
            ' Each DoWork run makes one set_update call; the completed handler above supplies the
            ' repetition.
            set_update()
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Stock"

    ''' <summary>
    ''' Pushes local stock rows for varcompanyxid2_first_stock_upload to the cloud in three steps:
    ''' prepare locally, copy in one batch, then run the local status procedure.
    ''' </summary>
    Sub first_stock_upload_sub()

        Try
            ' Lets this code read ucn.Text from the worker thread.
            Control.CheckForIllegalCrossThreadCalls = False
            Dim cnn3 As New SqlConnection(strconnection)
            'start
            'upload first to the cloud
            cnn3.Open()

            Dim cmd0 As New SqlCommand("fileupload_uploadstock", cnn3)

            'Define the stored procedure

            cmd0.CommandType = CommandType.StoredProcedure

            ' AddWithValue takes a value, not a type, as its second argument, so the enum given
            ' there is replaced at once by the text assigned to Value.
            cmd0.Parameters.AddWithValue("@ucn", SqlDbType.VarChar).Value = ucn.Text
            cmd0.Parameters.AddWithValue("@companyxid2", SqlDbType.VarChar).Value = varcompanyxid2_first_stock_upload

            cmd0.ExecuteNonQuery()
            cnn3.Close()
            'end
            'bulkupload
            Dim conn2 As New SqlConnection(strconnection)
            conn2.Open()
            Dim cmd As New SqlCommand("fileupload_select_uploadstock", conn2)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.AddWithValue("@companyxid", SqlDbType.VarChar).Value = varcompanyxid2_first_stock_upload
            cmd.Parameters.AddWithValue("@ucn", SqlDbType.VarChar).Value = ucn.Text

            Dim myReader As SqlDataReader

            ' The destination is the cloud table of the same name that first_stock_download_sub
            ' fills locally, so the upload and download passes move stock rows in opposite
            ' directions.
            Dim SQLConnection1 = New SqlConnection(connection_setting("SQL5109.site4now.net/<database>"))
            SQLConnection1.Open()


            Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(SQLConnection1)
                bulkCopy.DestinationTableName = "arcadia_acct_invoice3_stock"
                myReader = cmd.ExecuteReader()

                ' One batch, which the server keeps whole or not at all.
                bulkCopy.BatchSize = 0
                bulkCopy.WriteToServer(myReader)
                myReader.Close()
                SQLConnection1.Close()

            End Using
            conn2.Close()

            'updatestatus
            Dim conn3 As New SqlConnection(strconnection)
            conn3.Open()
            ' Reached only if the copy did not throw, since any exception jumps straight to the
            ' empty Catch.
            Dim cmd2 As New SqlCommand("fileupload_updatestatus_stock", conn3)
            cmd2.CommandType = CommandType.StoredProcedure
            cmd2.Parameters.AddWithValue("@companyxid", SqlDbType.VarChar).Value = varcompanyxid2_first_stock_upload
            cmd2.Parameters.AddWithValue("@ucn", SqlDbType.VarChar).Value = ucn.Text
            cmd2.ExecuteNonQuery()
            conn3.Close()
            'end update
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Pulls cloud stock rows for varcompanyxid2_first_stock into the local
    ''' arcadia_acct_invoice3_stock table while check_download_stock is ticked. It checks the ucn on
    ''' the cloud and runs one of two cloud update procedures, depending on whether the ucn's
    ''' internet value is null. It then copies the search result locally in batches of 200 and runs
    ''' one cloud procedure and one local procedure to record the load.
    ''' </summary>
    Public Sub first_stock_download_sub()
        ' Closed in Finally, so a step that throws leaves none of them open.
        Dim conn0, conn1, SQLConnection1, conn9, conn6 As SqlConnection
        Try
            Control.CheckForIllegalCrossThreadCalls = False

            ' Checked here as well as in the restart handler, so unticking the box during the
            ' company loop skips the companies not yet processed.
            If check_download_stock.Checked = False Then

            Else

                conn0 = New SqlConnection(connection_setting("SQL5109.site4now.net/<database>"))
                conn0.Open()
                Dim cmd50 As New SqlCommand("fileupload_checkstock", conn0)
                cmd50.CommandType = CommandType.StoredProcedure
                cmd50.Parameters.Add("@CompanyXID", SqlDbType.VarChar).Value = varcompanyxid2_first_stock
                cmd50.Parameters.Add("@InternetSearch", SqlDbType.VarChar).Value = ucn.Text
                Dim reader0 As SqlDataReader = cmd50.ExecuteReader
                ' Without a row from fileupload_checkstock, the pass does nothing beyond the
                ' check.
                If reader0.Read Then
                    ' A null internet value selects fileupload_updatestock with an empty
                    ' ForGlobalUCN; otherwise fileupload_updatestock2 receives the stored value.
                    ' Both procedures take the same three parameters.
                    If IsDBNull(reader0("internet")) Then
                        forglobalucn = ""
                        Using cnn7 = New SqlConnection(connection_setting("SQL5109.site4now.net/<database>"))
                            cnn7.Open()
                            Using cmd11 = New SqlCommand("fileupload_updatestock", cnn7)
                                cmd11.CommandType = CommandType.StoredProcedure
                                cmd11.Parameters.Add("@UCN", SqlDbType.VarChar).Value = ucn.Text
                                cmd11.Parameters.Add("@CompanyXID", SqlDbType.VarChar).Value = varcompanyxid2_first_stock
                                cmd11.Parameters.Add("@ForGlobalUCN", SqlDbType.VarChar).Value = forglobalucn
                                cmd11.ExecuteNonQuery()
                                cnn7.Close()
                            End Using
                        End Using
                    Else

                        ' forglobalucn is a form field that first_download_bulk also writes and
                        ' resets.
                        forglobalucn = reader0("internet")
                        Using cnn7 = New SqlConnection(connection_setting("SQL5109.site4now.net/<database>"))
                            cnn7.Open()
                            Using cmd11 = New SqlCommand("fileupload_updatestock2", cnn7)
                                cmd11.CommandType = CommandType.StoredProcedure
                                cmd11.Parameters.Add("@UCN", SqlDbType.VarChar).Value = ucn.Text
                                cmd11.Parameters.Add("@CompanyXID", SqlDbType.VarChar).Value = varcompanyxid2_first_stock

                                cmd11.Parameters.Add("@ForGlobalUCN", SqlDbType.VarChar).Value = forglobalucn
                                cmd11.ExecuteNonQuery()
                                cnn7.Close()
                            End Using
                        End Using



                    End If


                    ' conn0 still holds reader0 open, so the search runs on another connection.
                    conn1 = New SqlConnection(connection_setting("SQL5109.site4now.net/<database>"))
                    'start searching
                    conn1.Open()
                    Dim cmd3 As New SqlCommand("fileupload_Stock_search", conn1)
                    cmd3.CommandType = CommandType.StoredProcedure
                    cmd3.Parameters.Add("@CompanyXID", SqlDbType.VarChar).Value = varcompanyxid2_first_stock
                    cmd3.Parameters.Add("@UCN", SqlDbType.VarChar).Value = ucn.Text

                    'bulkupload
                    SQLConnection1 = New SqlConnection(strconnection)
                    SQLConnection1.Open()
                    Dim myReader2 As SqlDataReader

                    ' Sends every 200 rows as one batch, and columns map to the local table by
                    ' position because no mappings are set.
                    Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(SQLConnection1)
                        bulkCopy.DestinationTableName = "arcadia_acct_invoice3_stock"
                        myReader2 = cmd3.ExecuteReader()

                        bulkCopy.BatchSize = 200
                        bulkCopy.WriteToServer(myReader2)

                        myReader2.Close()
                        SQLConnection1.Close()

                        'end search

                        'now update the data


                        conn9 = New SqlConnection(connection_setting("SQL5109.site4now.net/<database>"))

                        conn9.Open()
                        ' Runs inside the Using block after WriteToServer has returned, so the
                        ' local rows are in place before both load procedures run.
                        Dim cmd6 As New SqlCommand("fileupload_StockForLoad", conn9)
                        cmd6.CommandType = CommandType.StoredProcedure
                        cmd6.Parameters.Add("@CompanyXID", SqlDbType.VarChar).Value = varcompanyxid2_first_stock
                        cmd6.Parameters.Add("@ForLoad", SqlDbType.VarChar).Value = ucn.Text

                        cmd6.ExecuteNonQuery()
                        cmd6.CommandTimeout = 0
                        conn9.Close()


                        ' insert the host table
                        conn6 = New SqlConnection(strconnection)

                        conn6.Open()
                        ' cmd6 is reused for the local procedure, now bound to conn6.
                        cmd6 = New SqlCommand("fileupload_StockInternet", conn6)
                        cmd6.CommandType = CommandType.StoredProcedure
                        cmd6.Parameters.Add("@CompanyXID", SqlDbType.VarChar).Value = varcompanyxid2_first_stock
                        cmd6.Parameters.Add("@UCN", SqlDbType.VarChar).Value = ucn.Text

                        cmd6.ExecuteNonQuery()
                        cmd6.CommandTimeout = 0
                        conn6.Close()

                    End Using
                    ' Reset only when every step before it succeeded; an exception skips it.
                    forglobalucn = ""

                    conn1.Close()


                End If
                conn0.Close()


            End If


        Catch ex As Exception

        Finally
            dispose_connections(conn0, conn1, SQLConnection1, conn9, conn6)
        End Try
    End Sub

    ''' <summary>
    ''' Same restart pattern, so the stock download pass repeats for as long as its box is ticked.
    ''' </summary>
    Private Sub first_stock_download_bw_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles first_stock_download_bw.RunWorkerCompleted
        Try
            If check_download_stock.Checked Then first_stock_download_bw.RunWorkerAsync()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs the download once for each of three company id fields in order, skipping any that is
    ''' empty. The id travels through varcompanyxid2_first_stock, which first_stock_download_sub
    ''' reads, so each assignment must come before its call.
    ''' </summary>
    Private Sub first_stock_download_bw_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles first_stock_download_bw.DoWork
        Try
            ' The If h = n branches amount to three fixed steps, so adding a company slot needs a
            ' new branch here and in the upload loop.
            For h As Integer = 1 To 3

                If h = 1 Then
                    varcompanyxid2_first_stock = varcompanyxid2

                    ' In Visual Basic a Nothing string compares equal to "", so an unset id is
                    ' skipped too.
                    If varcompanyxid2_first_stock = "" Then
                    Else
                        first_stock_download_sub()
                    End If


                End If

                If h = 2 Then
                    varcompanyxid2_first_stock = varcompanyxid3

                    If varcompanyxid2_first_stock = "" Then
                    Else
                        first_stock_download_sub()
                    End If

                End If

                If h = 3 Then
                    varcompanyxid2_first_stock = varcompanyxid4

                    If varcompanyxid2_first_stock = "" Then
                    Else
                        first_stock_download_sub()
                    End If
                End If

            Next


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same restart pattern for the stock upload pass, while its box is ticked.
    ''' </summary>
    Private Sub first_stock_upload_bw_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles first_stock_upload_bw.RunWorkerCompleted
        Try
            If Check_upload_stock.Checked Then first_stock_upload_bw.RunWorkerAsync()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same restart pattern for the sales upload and download passes, while their boxes are ticked.
    ''' </summary>
    Private Sub first_upload_sales_bw_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles first_upload_sales_bw.RunWorkerCompleted
        Try
            If Check_upload_sales.Checked Then first_upload_sales_bw.RunWorkerAsync()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub first_download_sales_bw_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles first_download_sales_bw.RunWorkerCompleted
        Try
            If Check_download_sales.Checked Then first_download_sales_bw.RunWorkerAsync()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Follows the same three-company sequence as the download loop, but through
    ''' varcompanyxid2_first_stock_upload. That field is separate from the download's, so the two
    ''' workers do not overwrite each other's id.
    ''' </summary>
    Private Sub first_stock_upload_bw_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles first_stock_upload_bw.DoWork
        Try
            For h As Integer = 1 To 3

                If h = 1 Then
                    varcompanyxid2_first_stock_upload = varcompanyxid2

                    ' An empty or Nothing id skips that company's upload.
                    If varcompanyxid2_first_stock_upload = "" Then
                    Else
                        first_stock_upload_sub()
                    End If


                End If

                If h = 2 Then
                    varcompanyxid2_first_stock_upload = varcompanyxid3

                    If varcompanyxid2_first_stock_upload = "" Then
                    Else
                        first_stock_upload_sub()
                    End If


                End If

                If h = 3 Then
                    varcompanyxid2_first_stock_upload = varcompanyxid4

                    If varcompanyxid2_first_stock_upload = "" Then
                    Else
                        first_stock_upload_sub()
                    End If


                End If

            Next
        Catch ex As Exception

        End Try
    End Sub


#End Region
End Class
