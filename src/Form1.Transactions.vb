' Keeps a local accounting database in step with a remote one through chains of BackgroundWorkers
' that tick-boxes on the form start and stop. Each box keeps its own account_usersettings row,
' with location named after the box and homepage holding ucn.Text. When ticked, a box also starts
' its chain: bgw_upload_transactions then bgw_download_transaction for journal entries;
' bgw_reverse, bg_download_deleted_sales, bg_upload_deleted_stock and bg_download_deleted_stock in
' a loop for deleted sales and stock; and main_reverse_deleted_transaction, which restarts itself,
' for locally deleted invoices. Workers share state through form fields: the company ids
' varcompanyxid2 to varcompanyxid4, a per-company id field set before each upload call, and the
' trans_ fields that download_transactions fills. Most handlers catch and discard exceptions, so a
' failed pass does not stop its loop.
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports vb = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub transactions_CheckedChanged(sender As Object, e As EventArgs) Handles transactions.CheckedChanged
        ' CheckForIllegalCrossThreadCalls is a shared property, so setting it here turns off the
        ' cross-thread check for every control in the process, not only this one. The worker
        ' methods rely on that, for example download_transactions reading ucn.Text from a worker
        ' thread.
        Control.CheckForIllegalCrossThreadCalls = False
        If transactions.Checked = False Then
            ' CancelAsync only requests a stop. None of the DoWork handlers shown read
            ' CancellationPending, so a pass already running finishes; the chain then stops, as
            ' it goes on only while this box is ticked.
            bgw_upload_transactions.CancelAsync()
            ' Clearing the box removes this company's 'transactions' settings row, keyed by
            ' varcompanyxid2.
            Dim conn3 As SqlConnection
            conn3 = New SqlConnection(strconnection)
            conn3.Open()
            Dim strsqlstock3 As String
            strsqlstock3 = "delete from account_usersettings where companyxid = @companyxid and location ='transactions' "
            Dim cmdstock3 As SqlCommand
            cmdstock3 = New SqlCommand(strsqlstock3, conn3)
            cmdstock3.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
            cmdstock3.ExecuteNonQuery()
            cmdstock3.CommandTimeout = 0
            conn3.Dispose()
        Else
            Try

                ' Deleting before inserting leaves one 'transactions' row for the company, so
                ' ticking the box twice does not add a duplicate settings row.
                Dim conn3 As SqlConnection
                conn3 = New SqlConnection(strconnection)
                conn3.Open()
                Dim strsqlstock3 As String
                strsqlstock3 = "delete from account_usersettings where companyxid = @companyxid and location ='transactions' "
                Dim cmdstock3 As SqlCommand
                cmdstock3 = New SqlCommand(strsqlstock3, conn3)
                cmdstock3.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                cmdstock3.ExecuteNonQuery()
                cmdstock3.CommandTimeout = 0
                conn3.Dispose()

                Dim conn32 As SqlConnection
                conn32 = New SqlConnection(strconnection)
                conn32.Open()
                Dim strsqlstock32 As String
                strsqlstock32 = "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@homepage,'transactions',@companyxid,@companyx,@companyxgroup)"
                Dim cmdstock32 As SqlCommand
                cmdstock32 = New SqlCommand(strsqlstock32, conn32)
                ' homepage stores ucn.Text, the same machine name that download_transactions
                ' appends to the internet tag of each remote row it copies.
                cmdstock32.Parameters.AddWithValue("@homepage", ucn.Text)
                cmdstock32.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                cmdstock32.Parameters.AddWithValue("@companyx", companyx & "")
                cmdstock32.Parameters.AddWithValue("@companyxgroup", companyxgroup & "")
                Dim reader32 As SqlDataReader
                reader32 = cmdstock32.ExecuteReader
                cmdstock32.CommandTimeout = 0
                conn32.Dispose()

                ' The beep is reached only when both the delete and the insert succeed. A failure
                ' skips the beep but not the worker start below, which sits outside the Try.
                Beep()

            Catch ex As Exception

            End Try
            ' RunWorkerAsync throws InvalidOperationException on a worker that is still running,
            ' for example when the box is cleared and ticked again during a pass. The IsBusy test
            ' avoids that, and the running pass carries the chain on.
            If bgw_upload_transactions.IsBusy = True Then

            Else
                bgw_upload_transactions.RunWorkerAsync()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies at most one remote general-journal row per call into the local database, then adds
    ''' ucn.Text to that row's remote internet tag so it is not selected again. The row's columns
    ''' are staged in the form's trans_ fields between the read and the insert, and the local lookup
    ''' uses the form-level connection_lookup, recordinsert_lookup and searchrecord_lookup fields.
    ''' Any failure is swallowed, which leaves the remote tag unchanged, so the same row is picked
    ''' again on a later call.
    ''' </summary>
    Sub download_transactions()
        Try
            Control.CheckForIllegalCrossThreadCalls = False
            Dim connection As SqlConnection
            connection = New SqlConnection(connection_setting("SQL5109.site4now.net/example_db"))
            connection.Open()
            Dim recordinsert As SqlCommand
            Dim searchrecord As SqlDataReader
            Dim strquery2 As String
            ' Picks remote rows for this company whose internet tag does not yet hold ucn.Text as
            ' one of its space-separated words. A row counts as fetched by this machine once that
            ' name has been appended to its tag.
            strquery2 = "Select * from account_generaljournal where companyxid = @companyxid and  ((' ' + internet + ' ' NOT LIKE '% ' + @ucn + ' %' AND @ucn <> '') OR internet IS NULL)"
            recordinsert = New SqlCommand(strquery2, connection)
            recordinsert.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
            recordinsert.Parameters.AddWithValue("@ucn", ucn.Text)
            searchrecord = recordinsert.ExecuteReader()

            ' Only the first matching row is used, and with no ORDER BY SQL Server may return the
            ' rows in any order. Remaining rows wait for later calls, one per pass.
            If searchrecord.Read Then

                trans_sn = searchrecord("sn")
                If IsDBNull(searchrecord("sn")) Then
                Else
                    trans_sn = searchrecord("sn")
                End If
                ' A NULL column sets the matching trans_ field to Nothing, so no value of the
                ' previous row is carried over; & "" sends it as an empty string.
                If IsDBNull(searchrecord("companyxid")) Then
                    trans_companyxid = Nothing
                Else
                    trans_companyxid = searchrecord("companyxid")
                End If
                If IsDBNull(searchrecord("companyx")) Then
                    trans_companyx = Nothing
                Else
                    trans_companyx = searchrecord("companyx")
                End If
                If IsDBNull(searchrecord("companyxgroup")) Then
                    trans_companyxgroup = Nothing
                Else
                    trans_companyxgroup = searchrecord("companyxgroup")
                End If
                If IsDBNull(searchrecord("what")) Then
                    trans_what = Nothing
                Else
                    trans_what = searchrecord("what")
                End If
                If IsDBNull(searchrecord("CompanyName")) Then
                    trans_companyname = Nothing
                Else
                    trans_companyname = searchrecord("CompanyName")
                End If

                If IsDBNull(searchrecord("codetype2")) Then
                    trans_codetype2 = Nothing
                Else
                    trans_codetype2 = searchrecord("codetype2")
                End If
                If IsDBNull(searchrecord("journaldescription")) Then
                    trans_journaldescription = Nothing
                Else
                    trans_journaldescription = searchrecord("journaldescription")
                End If
                If IsDBNull(searchrecord("reverse")) Then
                    trans_reverse = Nothing
                Else
                    trans_reverse = searchrecord("reverse")
                End If
                If IsDBNull(searchrecord("debit")) Then
                    trans_debit = Nothing
                Else
                    trans_debit = searchrecord("debit")
                End If
                If IsDBNull(searchrecord("credit")) Then
                    trans_credit = Nothing
                Else
                    trans_credit = searchrecord("credit")
                End If
                If IsDBNull(searchrecord("amount")) Then
                    trans_amount = Nothing
                Else
                    trans_amount = searchrecord("amount")
                End If
                If IsDBNull(searchrecord("glcode")) Then
                    trans_glcode = Nothing
                Else
                    trans_glcode = searchrecord("glcode")
                End If
                If IsDBNull(searchrecord("glcode2")) Then
                    trans_glcode2 = Nothing
                Else
                    trans_glcode2 = searchrecord("glcode2")
                End If
                If IsDBNull(searchrecord("accountid")) Then
                    trans_accountid = Nothing
                Else
                    trans_accountid = searchrecord("accountid")
                End If
                If IsDBNull(searchrecord("accounttype")) Then
                    trans_accounttype = Nothing
                Else
                    trans_accounttype = searchrecord("accounttype")
                End If
                If IsDBNull(searchrecord("description")) Then
                    trans_description = Nothing
                Else
                    trans_description = searchrecord("description")
                End If
                If IsDBNull(searchrecord("Type")) Then
                    trans_type = Nothing
                Else
                    trans_type = searchrecord("Type")
                End If
                If IsDBNull(searchrecord("type2")) Then
                    trans_type2 = Nothing
                Else
                    trans_type2 = searchrecord("type2")
                End If
                If IsDBNull(searchrecord("codetype")) Then
                    trans_codetype = Nothing
                Else
                    trans_codetype = searchrecord("codetype")
                End If
                If IsDBNull(searchrecord("code")) Then
                    trans_code = Nothing
                Else
                    trans_code = searchrecord("code")
                End If
                If IsDBNull(searchrecord("monthno")) Then
                    trans_monthno = Nothing
                Else
                    trans_monthno = searchrecord("monthno")
                End If
                If IsDBNull(searchrecord("dyear")) Then
                    trans_dyear = Nothing
                Else
                    trans_dyear = searchrecord("dyear")
                End If
                If IsDBNull(searchrecord("ddate")) Then
                    trans_ddate = Nothing
                Else
                    trans_ddate = searchrecord("ddate")
                End If
                If IsDBNull(searchrecord("internet")) Then
                    trans_internet = Nothing
                Else
                    trans_internet = searchrecord("internet")
                End If
                ' The local table is searched for a row whose download_sn equals the remote sn. If
                ' an earlier call inserted the row but failed before tagging it remotely, the row
                ' comes back from the remote query, and this check stops a second local copy.
                connection_lookup = New SqlConnection(strconnection)
                connection_lookup.Open()

                strquery_lookup = "select * from account_generaljournal where companyxid = @companyxid and download_sn = @download_sn"

                recordinsert_lookup = New SqlCommand(strquery_lookup, connection_lookup)
                recordinsert_lookup.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                recordinsert_lookup.Parameters.AddWithValue("@download_sn", trans_sn & "")
                searchrecord_lookup = recordinsert_lookup.ExecuteReader()
                recordinsert_lookup.CommandTimeout = 0
                If searchrecord_lookup.Read Then

                Else

                    Dim conn3 As SqlConnection
                    conn3 = New SqlConnection(strconnection)
                    conn3.Open()
                    Dim strsqlstock3 As String
                    ' The local copy keeps the remote sn in download_sn for the duplicate check
                    ' above, and its internet column is fixed to 'Downloaded'. Each value is sent
                    ' as a string through & "", so a NULL source column arrives as an empty string
                    ' and SQL Server converts the text to each column's type.
                    strsqlstock3 = "insert into account_generaljournal (download_sn,companyxid,companyx,companyxgroup,what,companyname,codetype2,journaldescription,reverse,debit,credit,amount,glcode,glcode2,accountid,accounttype,description,type,type2,codetype,code,monthno,dyear,ddate,internet)values (@download_sn,@companyxid, @companyx, @companyxgroup, @what, @companyname, @codetype2, @journaldescription, @reverse, @debit, @credit, @amount, @glcode, @glcode2, @accountid, @accounttype, @description, @type, @type2, @codetype, @code, @monthno, @dyear, @ddate,'Downloaded')"
                    Dim cmdstock3 As SqlCommand
                    cmdstock3 = New SqlCommand(strsqlstock3, conn3)
                    cmdstock3.Parameters.AddWithValue("@download_sn", trans_sn & "")
                    cmdstock3.Parameters.AddWithValue("@companyxid", trans_companyxid & "")
                    cmdstock3.Parameters.AddWithValue("@companyx", trans_companyx & "")
                    cmdstock3.Parameters.AddWithValue("@companyxgroup", trans_companyxgroup & "")
                    cmdstock3.Parameters.AddWithValue("@what", trans_what & "")
                    cmdstock3.Parameters.AddWithValue("@companyname", trans_companyname & "")
                    cmdstock3.Parameters.AddWithValue("@codetype2", trans_codetype2 & "")
                    cmdstock3.Parameters.AddWithValue("@journaldescription", trans_journaldescription & "")
                    cmdstock3.Parameters.AddWithValue("@reverse", trans_reverse & "")
                    cmdstock3.Parameters.AddWithValue("@debit", trans_debit & "")
                    cmdstock3.Parameters.AddWithValue("@credit", trans_credit & "")
                    cmdstock3.Parameters.AddWithValue("@amount", trans_amount & "")
                    cmdstock3.Parameters.AddWithValue("@glcode", trans_glcode & "")
                    cmdstock3.Parameters.AddWithValue("@glcode2", trans_glcode2 & "")
                    cmdstock3.Parameters.AddWithValue("@accountid", trans_accountid & "")
                    cmdstock3.Parameters.AddWithValue("@accounttype", trans_accounttype & "")
                    cmdstock3.Parameters.AddWithValue("@description", trans_description & "")
                    cmdstock3.Parameters.AddWithValue("@type", trans_type & "")
                    cmdstock3.Parameters.AddWithValue("@type2", trans_type2 & "")
                    cmdstock3.Parameters.AddWithValue("@codetype", trans_codetype & "")
                    cmdstock3.Parameters.AddWithValue("@code", trans_code & "")
                    cmdstock3.Parameters.AddWithValue("@monthno", trans_monthno & "")
                    cmdstock3.Parameters.AddWithValue("@dyear", trans_dyear & "")
                    cmdstock3.Parameters.AddWithValue("@ddate", trans_ddate & "")
                    Dim reader As SqlDataReader
                    reader = cmdstock3.ExecuteReader
                    cmdstock3.CommandTimeout = 50
                    conn3.Dispose()

                End If

                    'upload
                    Dim connection2 As SqlConnection
                    ' The tag update runs whether or not the local insert happened. A row that was
                    ' already present locally is still marked, so it stops coming back from the
                    ' remote query.
                    connection2 = New SqlConnection(connection_setting("SQL5109.site4now.net/example_db"))
                    connection2.Open()

                    Dim searchrecordr As SqlCommand
                    Dim strqueryr As String
                    strqueryr = "update account_generaljournal set internet = @internet where sn = @sn "
                    searchrecordr = New SqlCommand(strqueryr, connection2)
                    ' Worked example: with an internet tag of "PC1" and ucn.Text "PC2", the tag
                    ' becomes "PC1 PC2". For a NULL tag, trans_internet is Nothing, so the result
                    ' is " PC2". The select wraps the tag in spaces, so the leading space still
                    ' matches on the next call.
                    searchrecordr.Parameters.AddWithValue("@internet", trans_internet & " " & ucn.Text)
                    searchrecordr.Parameters.AddWithValue("@sn", trans_sn & "")
                    searchrecordr.ExecuteNonQuery()
                    searchrecordr.CommandTimeout = 0

                    connection2.Dispose()

                connection_lookup.Close()

            End If
            connection.Close()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Each finished upload pass starts a download pass. No IsBusy test is made, so if
    ''' bgw_download_transaction is still running, RunWorkerAsync throws and the Catch discards it,
    ''' skipping that start.
    ''' </summary>
    Private Sub bgw_upload_transactions_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgw_upload_transactions.RunWorkerCompleted
        Try
            Control.CheckForIllegalCrossThreadCalls = False

            bgw_download_transaction.RunWorkerAsync()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs upload_transaction once for each non-empty company id among varcompanyxid2,
    ''' varcompanyxid3 and varcompanyxid4, in that order. varcompanyxid2_upload_transaction holds
    ''' the id in use for the length of each call.
    ''' </summary>
    Private Sub bgw_upload_transactions_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgw_upload_transactions.DoWork
        Try
            Control.CheckForIllegalCrossThreadCalls = False
            ' Each value of the loop index selects one of the three id slots. An exception in any
            ' call leaves the loop through the outer Try, so the ids after it are skipped for this
            ' pass.
            For comnpname = 1 To 3

                If comnpname = 1 Then

                    varcompanyxid2_upload_transaction = varcompanyxid2

                    ' An empty id slot means no company is set for it, so no upload is made.
                    If varcompanyxid2_upload_transaction = "" Then
                    Else

                        upload_transaction()

                    End If

                End If

                If comnpname = 2 Then

                    varcompanyxid2_upload_transaction = varcompanyxid3

                    If varcompanyxid2_upload_transaction = "" Then
                    Else

                        upload_transaction()

                    End If

                End If

                If comnpname = 3 Then

                    varcompanyxid2_upload_transaction = varcompanyxid4

                    If varcompanyxid2_upload_transaction = "" Then
                    Else

                        upload_transaction()

                    End If

                End If
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Ticking or clearing the box works like the transactions box, using the
    ''' 'reversed_transaction_chk' settings row. Here the whole handler is wrapped in a Try, so a
    ''' database error on either branch is discarded.
    ''' </summary>
    Private Sub reversed_transaction_chk_CheckedChanged(sender As Object, e As EventArgs) Handles reversed_transaction_chk.CheckedChanged
        Try
            Control.CheckForIllegalCrossThreadCalls = False
            If reversed_transaction_chk.Checked = False Then
                ' All four workers of the deleted-sales and deleted-stock cycle are asked to stop.
                ' A running pass still ends normally, and
                ' bg_download_deleted_stock_RunWorkerCompleted then declines to restart
                ' bgw_reverse because the box is clear.
                bgw_reverse.CancelAsync()

                bg_download_deleted_sales.CancelAsync()
                bg_upload_deleted_stock.CancelAsync()
                bg_download_deleted_stock.CancelAsync()
                Dim conn3 As SqlConnection
                conn3 = New SqlConnection(strconnection)
                conn3.Open()
                Dim strsqlstock3 As String
                strsqlstock3 = "delete from account_usersettings where companyxid = @companyxid and location ='reversed_transaction_chk' "
                Dim cmdstock3 As SqlCommand
                cmdstock3 = New SqlCommand(strsqlstock3, conn3)
                cmdstock3.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                cmdstock3.ExecuteNonQuery()
                cmdstock3.CommandTimeout = 0
                conn3.Dispose()
            Else
                Try

                    ' As with the transactions box, the delete before the insert keeps one
                    ' settings row per company for this location.
                    Dim conn3 As SqlConnection
                    conn3 = New SqlConnection(strconnection)
                    conn3.Open()
                    Dim strsqlstock3 As String
                    strsqlstock3 = "delete from account_usersettings where companyxid = @companyxid and location ='reversed_transaction_chk' "
                    Dim cmdstock3 As SqlCommand
                    cmdstock3 = New SqlCommand(strsqlstock3, conn3)
                    cmdstock3.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                    cmdstock3.ExecuteNonQuery()
                    cmdstock3.CommandTimeout = 0
                    conn3.Dispose()

                    Dim conn32 As SqlConnection
                    conn32 = New SqlConnection(strconnection)
                    conn32.Open()
                    Dim strsqlstock32 As String
                    strsqlstock32 = "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@homepage,'reversed_transaction_chk',@companyxid,@companyx,@companyxgroup)"
                    Dim cmdstock32 As SqlCommand
                    cmdstock32 = New SqlCommand(strsqlstock32, conn32)
                    cmdstock32.Parameters.AddWithValue("@homepage", ucn.Text)
                    cmdstock32.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                    cmdstock32.Parameters.AddWithValue("@companyx", companyx & "")
                    cmdstock32.Parameters.AddWithValue("@companyxgroup", companyxgroup & "")
                    Dim reader32 As SqlDataReader
                    reader32 = cmdstock32.ExecuteReader
                    cmdstock32.CommandTimeout = 0
                    conn32.Dispose()

                    Beep()

                Catch ex As Exception

                End Try
                ' The IsBusy test stops a second start while a bgw_reverse pass from an earlier
                ' tick is still running.
                If bgw_reverse.IsBusy = True Then

                Else
                    ' Starts the cycle bgw_reverse, bg_download_deleted_sales,
                    ' bg_upload_deleted_stock, bg_download_deleted_stock, then bgw_reverse again
                    ' while this box stays ticked.
                    bgw_reverse.RunWorkerAsync()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same three-slot loop as bgw_upload_transactions_DoWork, but it calls upload_deleted_sales,
    ''' with varcompanyxid2_upload_deleted_sales holding the current id. An empty id is skipped, and
    ''' an exception ends the remaining slots for this pass.
    ''' </summary>
    Private Sub bgw_reverse_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgw_reverse.DoWork

        Try
            Control.CheckForIllegalCrossThreadCalls = False
            For comnpname = 1 To 3

                If comnpname = 1 Then

                    varcompanyxid2_upload_deleted_sales = varcompanyxid2

                    If varcompanyxid2_upload_deleted_sales = "" Then
                    Else

                        upload_deleted_sales()

                    End If

                End If

                If comnpname = 2 Then

                    varcompanyxid2_upload_deleted_sales = varcompanyxid3

                    If varcompanyxid2_upload_deleted_sales = "" Then
                    Else

                        upload_deleted_sales()

                    End If

                End If

                If comnpname = 3 Then

                    varcompanyxid2_upload_deleted_sales = varcompanyxid4

                    If varcompanyxid2_upload_deleted_sales = "" Then
                    Else

                        upload_deleted_sales()

                    End If

                End If
            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Moves the cycle on to bg_download_deleted_sales. With no IsBusy test, a start on a busy
    ''' worker throws and is discarded, which breaks the cycle until the box is ticked again.
    ''' </summary>
    Private Sub bgw_reverse_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgw_reverse.RunWorkerCompleted
        Try

            bg_download_deleted_sales.RunWorkerAsync()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stores or removes the 'reverse_transaction' settings row, like the other boxes, and starts
    ''' or stops main_reverse_deleted_transaction. A single Try covers both branches.
    ''' </summary>
    Private Sub reverse_transaction_CheckedChanged(sender As Object, e As EventArgs) Handles reverse_transaction.CheckedChanged
        Try
            If reverse_transaction.Checked = False Then
                main_reverse_deleted_transaction.CancelAsync()
                Dim conn3 As SqlConnection
                conn3 = New SqlConnection(strconnection)
                conn3.Open()
                Dim strsqlstock3 As String
                strsqlstock3 = "delete from account_usersettings where companyxid = @companyxid and location ='reverse_transaction' "
                Dim cmdstock3 As SqlCommand
                cmdstock3 = New SqlCommand(strsqlstock3, conn3)
                cmdstock3.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                cmdstock3.ExecuteNonQuery()
                cmdstock3.CommandTimeout = 0
                conn3.Dispose()
            Else
                ' forbackgroundcheck is set to "yes" only on ticking; the cleared branch leaves it
                ' as it is.
                forbackgroundcheck = "yes"

                Dim conn3 As SqlConnection
                conn3 = New SqlConnection(strconnection)
                conn3.Open()
                Dim strsqlstock3 As String
                strsqlstock3 = "delete from account_usersettings where companyxid = @companyxid and location ='reverse_transaction' "
                Dim cmdstock3 As SqlCommand
                cmdstock3 = New SqlCommand(strsqlstock3, conn3)
                cmdstock3.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                cmdstock3.ExecuteNonQuery()
                cmdstock3.CommandTimeout = 0
                conn3.Dispose()

                ' The insert comes after the delete of the same location, so the company keeps one
                ' 'reverse_transaction' row.
                Dim conn32 As SqlConnection
                conn32 = New SqlConnection(strconnection)
                conn32.Open()
                Dim strsqlstock32 As String
                strsqlstock32 = "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@homepage,'reverse_transaction',@companyxid,@companyx,@companyxgroup)"
                Dim cmdstock32 As SqlCommand
                cmdstock32 = New SqlCommand(strsqlstock32, conn32)
                cmdstock32.Parameters.AddWithValue("@homepage", ucn.Text)
                cmdstock32.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                cmdstock32.Parameters.AddWithValue("@companyx", companyx & "")
                cmdstock32.Parameters.AddWithValue("@companyxgroup", companyxgroup & "")
                Dim reader32 As SqlDataReader
                reader32 = cmdstock32.ExecuteReader
                cmdstock32.CommandTimeout = 0
                conn32.Dispose()

                Beep()

                ' Once started, this worker restarts itself from its completion handler while the
                ' box stays ticked, so it polls with no delay between passes.
                If main_reverse_deleted_transaction.IsBusy = True Then

                Else
                    main_reverse_deleted_transaction.RunWorkerAsync()

                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Takes the first row from the select_delete_stock procedure for
    ''' varcompanyxid2_reverse_deleted_stock, runs delete_stock with its mainsn and invoiceno, and
    ''' then marks that row 'deleted_in' in arcadia_acct_invoice3_stock_deleted. At most one row is
    ''' handled per call.
    ''' </summary>
    Sub reverse_deleted_stock()
        Try

            Dim conn As SqlConnection
            conn = New SqlConnection(strconnection)
            Dim cmd As SqlCommand = New SqlCommand("select_delete_stock", conn)
            cmd.CommandType = CommandType.StoredProcedure
            ' The company id is trimmed before it is passed to both stored procedures.
            cmd.Parameters.Add(("@companyxidx"), SqlDbType.VarChar).Value = varcompanyxid2_reverse_deleted_stock.Trim()
            conn.Open()

            Dim reader As SqlDataReader = cmd.ExecuteReader

            If reader.Read Then
                ' Converting a NULL mainsn or invoiceno to String throws. The outer Catch then
                ' ends the call with nothing deleted or marked.
                Dim del_varsn As String = reader("mainsn")


                Dim del_varinvoiceno As String = reader("invoiceno")

                Dim strconn23 As String = strconnection

                Using con As SqlConnection = New SqlConnection(strconn23)
                    Using cmd4 As SqlCommand = New SqlCommand("delete_stock", con)
                        cmd4.CommandType = CommandType.StoredProcedure
                        cmd4.Parameters.Add(("@companyxidx"), SqlDbType.VarChar).Value = varcompanyxid2_reverse_deleted_stock.Trim()
                        cmd4.Parameters.Add(("@del_varsn"), SqlDbType.VarChar).Value = del_varsn
                        cmd4.Parameters.Add(("@del_varinvoiceno"), SqlDbType.VarChar).Value = del_varinvoiceno


                        ' A failure in delete_stock ends the call before the deleted-stock row
                        ' below is marked 'deleted_in', so the deletion is tried again next pass.
                        Try
                            ' con and cmd4 are closed by their Using blocks even when the Catch
                            ' leaves the method early. Only the reader's connection, conn, needs
                            ' closing by hand there.
                            con.Open()

                            cmd4.ExecuteNonQuery()
                        Catch ex As Exception
                            conn.Close()
                            Exit Sub
                        End Try
                    End Using
                End Using


                ' The 'deleted_in' mark is written only after delete_stock has succeeded, so the
                ' source row records a completed deletion.
                Dim conn9 As SqlConnection
                conn9 = New SqlConnection(strconnection)
                conn9.Open()
                Dim strsqlstock9 As String
                strsqlstock9 = "update arcadia_acct_invoice3_stock_deleted set internet='deleted_in' where companyxid = @companyxid and mainsn = @mainsn "
                Dim cmdstock9 As SqlCommand
                cmdstock9 = New SqlCommand(strsqlstock9, conn9)
                cmdstock9.Parameters.AddWithValue("@companyxid", varcompanyxid2_reverse_deleted_stock & "")
                cmdstock9.Parameters.AddWithValue("@mainsn", del_varsn & "")
                cmdstock9.ExecuteNonQuery()
                cmdstock9.CommandTimeout = 0
                conn9.Dispose()
            End If

            conn.Close()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Reads one locally deleted sale for varcompanyxid2 that is still marked 'downloaded', deletes
    ''' the matching invoice lines from arcadia_acct_invoice3, and then marks the deleted-sale row
    ''' 'deleted_in' so the next pass moves on to the next one.
    ''' </summary>
    Private Sub main_reverse_deleted_transaction_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles main_reverse_deleted_transaction.DoWork
        Dim connection10 As SqlConnection = Nothing
        Try
            connection10 = New SqlConnection(strconnection)
            connection10.Open()
            Dim recordinsert10 As SqlCommand
            Dim searchrecord10 As SqlDataReader
            Dim strquery10 As String
            strquery10 = "SELECT  * FROM arcadia_acct_invoice3_deleted where companyxid = @companyxid and  internet ='downloaded'"
            recordinsert10 = New SqlCommand(strquery10, connection10)
            recordinsert10.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
            searchrecord10 = recordinsert10.ExecuteReader()
            ' Only the first row is handled. The rest are taken one per pass as the completion
            ' handler restarts the worker.
            If searchrecord10.Read Then

                ' A NULL mainsn or invoiceno makes this conversion throw. The row then stays
                ' 'downloaded' and is read again on the next pass.
                Dim del_varsn As String = searchrecord10("mainsn")


                Dim del_varinvoiceno As String = searchrecord10("invoiceno")

                Dim connection As SqlConnection
                connection = New SqlConnection(strconnection)
                connection.Open()
                Dim searchrecord As SqlCommand
                Dim strquery As String
                ' Every invoice line with the same mainsn, invoiceno and company is removed. If
                ' none exist, for example on a retry after the earlier delete succeeded, the
                ' statement simply affects no rows.
                strquery = "delete from arcadia_acct_invoice3 where mainsn = @mainsn and invoiceno = @invoiceno and companyxid = @companyxid"
                searchrecord = New SqlCommand(strquery, connection)
                searchrecord.Parameters.AddWithValue("@mainsn", del_varsn & "")
                searchrecord.Parameters.AddWithValue("@invoiceno", del_varinvoiceno & "")
                searchrecord.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                searchrecord.ExecuteNonQuery()
                searchrecord.CommandTimeout = 0
                connection.Dispose()


                ' The mark is written after the delete. A failure between the two leaves the row
                ' 'downloaded', and the next pass repeats a delete that now finds nothing and then
                ' marks the row.
                Dim conn As SqlConnection
                conn = New SqlConnection(strconnection)
                conn.Open()
                Dim strsql3 As String
                strsql3 = "update arcadia_acct_invoice3_deleted set internet='deleted_in' where companyxid = @companyxid and mainsn = @mainsn "
                Dim cmd3 As SqlCommand
                cmd3 = New SqlCommand(strsql3, conn)
                cmd3.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                cmd3.Parameters.AddWithValue("@mainsn", del_varsn & "")
                cmd3.ExecuteNonQuery()
                cmd3.CommandTimeout = 0
                conn.Dispose()
            End If
            connection10.Close()
        Catch ex As Exception

        Finally
            ' A failed delete or update no longer leaves connection10 open.
            If connection10 IsNot Nothing Then connection10.Close()
        End Try

    End Sub

    Private Sub main_reverse_deleted_transaction_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles main_reverse_deleted_transaction.RunWorkerCompleted
        ' Restarts every time it completes while reverse_transaction is ticked, handling at most
        ' one deleted sale per pass.
        If reverse_transaction.Checked Then main_reverse_deleted_transaction.RunWorkerAsync()
    End Sub

    Private Sub type4x_TextChanged(sender As Object, e As EventArgs) Handles type4x.TextChanged

    End Sub

    ''' <summary>
    ''' When upload_inventory_new is busy, this pass ends at once. The completion handler still
    ''' restarts the worker, so the upload is tried again right away.
    ''' </summary>
    Private Sub first_inventory_upload_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles first_inventory_upload.DoWork
        ' The pass is skipped while upload_inventory_new runs the same upload.
        If upload_inventory_new.IsBusy = True Then

        Else
            first_upload_inventory_method()
        End If
    End Sub

    ''' <summary>
    ''' BackgroundWorker clears IsBusy before it raises RunWorkerCompleted, so the test here is
    ''' false. The worker therefore restarts after every pass, with no delay and no check box that
    ''' can stop it.
    ''' </summary>
    Private Sub first_inventory_upload_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles first_inventory_upload.RunWorkerCompleted
        Try
            If first_inventory_upload.IsBusy = True Then

            Else
                first_inventory_upload.RunWorkerAsync()
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Second step of the deleted-sales cycle. Exceptions from download_deleted_sales are
    ''' discarded, and the completion handler moves on to the next step either way.
    ''' </summary>
    Private Sub bg_download_deleted_sales_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bg_download_deleted_sales.DoWork
        Try
            Control.CheckForIllegalCrossThreadCalls = False
            download_deleted_sales()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The handoff to the third step happens only when bg_upload_deleted_stock is idle. If it is
    ''' busy, this branch of the cycle ends here.
    ''' </summary>
    Private Sub bg_download_deleted_sales_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bg_download_deleted_sales.RunWorkerCompleted
        If bg_upload_deleted_stock.IsBusy = True Then

        Else
            bg_upload_deleted_stock.RunWorkerAsync()

        End If
    End Sub

    ''' <summary>
    ''' Third step of the cycle. As in the other steps, errors from upload_deleted_stock are
    ''' discarded and the cycle continues.
    ''' </summary>
    Private Sub bg_upload_deleted_stock_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bg_upload_deleted_stock.DoWork
        Try
            Control.CheckForIllegalCrossThreadCalls = False
            upload_deleted_stock()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The handoff to the last step, bg_download_deleted_stock, is skipped when that worker is
    ''' already running.
    ''' </summary>
    Private Sub bg_upload_deleted_stock_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bg_upload_deleted_stock.RunWorkerCompleted
        If bg_download_deleted_stock.IsBusy = True Then

        Else
            bg_download_deleted_stock.RunWorkerAsync()
        End If
    End Sub
    ''' <summary>
    ''' Last step of the cycle; its completion handler starts bgw_reverse again unless it is already
    ''' running or reversed_transaction_chk has been cleared.
    ''' </summary>
    Private Sub bg_download_deleted_stock_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bg_download_deleted_stock.DoWork
        Try
            download_deleted_stock()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' This is the only place in the cycle that checks reversed_transaction_chk. Once the box is
    ''' cleared, the loop stops after the current pass reaches this point.
    ''' </summary>
    Private Sub bg_download_deleted_stock_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bg_download_deleted_stock.RunWorkerCompleted
        If bgw_reverse.IsBusy = True OrElse reversed_transaction_chk.Checked = False Then

        Else
            bgw_reverse.RunWorkerAsync()
        End If

    End Sub
End Class
