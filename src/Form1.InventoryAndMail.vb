' Runs the inventory, stock-reversal, low-stock and transaction background loops, sends the
' low-stock report by mail, and lets an administrator wipe the cloud records. Most workers call
' one routine once for each non-empty company id in varcompanyxid2, varcompanyxid3 and
' varcompanyxid4. They hand the id over by setting a shared field that the routine reads, not by
' passing a parameter. Checkbox handlers save their ticked state as a row in account_usersettings,
' removing the old row and inserting a new one keyed by companyxid and location, and then start or
' cancel a worker. The RunWorkerCompleted handlers restart their workers, so each job keeps
' running while its trigger allows it. Most failures end in empty Catch blocks.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.TextBox
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Window
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Drawing.Printing
Imports System.Net
Imports System.Net.Mail
Imports System.Security.Cryptography.X509Certificates
Imports System.ComponentModel

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Calls first_upload_inventory_method once for each non-empty id among varcompanyxid2,
    ''' varcompanyxid3 and varcompanyxid4. The id goes through
    ''' varcompanyxid2_first_upload_inventory_method, so that field must be set just before each
    ''' call. Example: if varcompanyxid3 is empty and the other two are set, the method runs twice,
    ''' first for varcompanyxid2 and then for varcompanyxid4.
    ''' </summary>
    Private Sub upload_inventory_new_DoWork(sender As Object, e As DoWorkEventArgs) Handles upload_inventory_new.DoWork


        Try


            Dim startcount As Integer = 1


            ' The three ids are always visited in the same order. An exception from any call jumps
            ' to the outer Catch and ends the whole pass, so the ids that come after it are
            ' skipped until the next restart.
            For startcount = 1 To 3

                If (startcount = 1) Then

                    varcompanyxid2_first_upload_inventory_method = varcompanyxid2

                    If varcompanyxid2_first_upload_inventory_method = "" Then
                    Else
                        first_upload_inventory_method()
                    End If

                End If



                If (startcount = 2) Then

                    varcompanyxid2_first_upload_inventory_method = varcompanyxid3

                    If varcompanyxid2_first_upload_inventory_method = "" Then
                    Else
                        first_upload_inventory_method()
                    End If

                End If

                If (startcount = 3) Then

                    varcompanyxid2_first_upload_inventory_method = varcompanyxid4

                    If varcompanyxid2_first_upload_inventory_method = "" Then
                    Else
                        first_upload_inventory_method()
                    End If

                End If


            Next

        Catch ex As Exception

        End Try

    End Sub

    Private Sub upload_inventory_new_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles upload_inventory_new.RunWorkerCompleted

        ' RunWorkerAsync throws when the worker is still busy, so IsBusy is tested first.
        ' Unticking check_upload_inventory makes this handler return without a restart, and that
        ' ends the loop once the current pass finishes.
        If upload_inventory_new.IsBusy = True OrElse check_upload_inventory.Checked = False Then

            Exit Sub

        Else

            ' Restarting from the completed handler turns the worker into a continuous loop with
            ' no pause between passes while check_upload_inventory is ticked. e is not examined,
            ' so a pass that failed is also followed by a restart.
            upload_inventory_new.RunWorkerAsync()

            Exit Sub
        End If

    End Sub


    ''' <summary>
    ''' Has no Try of its own. An exception from download_transactions is caught by the
    ''' BackgroundWorker and placed in e.Error, which the completed handler does not read.
    ''' </summary>
    Private Sub bgw_download_transaction_DoWork(sender As Object, e As DoWorkEventArgs) Handles bgw_download_transaction.DoWork
        download_transactions()
    End Sub

    Private Sub bgw_download_transaction_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgw_download_transaction.RunWorkerCompleted

        ' The busy test is on bgw_upload_transactions because that is the worker about to be
        ' started. An unticked transactions box stops the chain after the current download.
        If bgw_upload_transactions.IsBusy = True OrElse transactions.Checked = False Then

            Exit Sub

        Else

            ' A finished download starts the upload worker instead of restarting itself, so the
            ' two workers run as a chain while transactions is ticked.
            bgw_upload_transactions.RunWorkerAsync()

            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Both branches first delete this company's account_usersettings row with location
    ''' 'reverse_sales'. Ticking then inserts a new row, so ticking again does not leave two rows.
    ''' The row stores ucn.Text as homepage, along with companyx and companyxgroup.
    ''' </summary>
    Private Sub reverse_sales_CheckedChanged(sender As Object, e As EventArgs) Handles reverse_sales.CheckedChanged
        Try
            If reverse_sales.Checked = False Then

                ' CancelAsync only raises a flag, and delete_stock_DoWork never checks
                ' CancellationPending. The pass already running therefore finishes, and the loop
                ' then stops because delete_stock_RunWorkerCompleted finds reverse_sales unticked.
                delete_stock.CancelAsync()

                'delete
                Dim conndelete As New SqlClient.SqlConnection(strconnection)
                conndelete.Open()
                Dim sqlqueryupdate As String = "delete from account_usersettings where companyxid =@companyxid and location ='reverse_sales' "
                Dim command4 As SqlClient.SqlCommand
                command4 = New SqlClient.SqlCommand(sqlqueryupdate, conndelete)
                command4.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                command4.ExecuteNonQuery()
                command4.CommandTimeout = 0
                conndelete.Dispose()

            Else


                forbackgroundcheck = "yes"

                'delete
                Dim conndelete2 As New SqlClient.SqlConnection(strconnection)
                conndelete2.Open()
                Dim sqlqueryupdate2 As String = "delete from account_usersettings where companyxid =@companyxid and location ='reverse_sales' "
                Dim command5 As SqlClient.SqlCommand
                command5 = New SqlClient.SqlCommand(sqlqueryupdate2, conndelete2)
                command5.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                command5.ExecuteNonQuery()
                command5.CommandTimeout = 0
                conndelete2.Dispose()


                Dim conn As New SqlClient.SqlConnection(strconnection)
                conn.Open()
                ' The insert is run through ExecuteReader and the reader is never read. Disposing
                ' the connection a few lines later closes it.
                Dim sqlquery As String = "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@homepage,'reverse_sales',@companyxid,@companyx,@companyxgroup)"
                Dim command As SqlClient.SqlCommand
                Dim reader As SqlClient.SqlDataReader
                command = New SqlClient.SqlCommand(sqlquery, conn)
                command.Parameters.AddWithValue("@homepage", ucn.Text & "")
                command.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                command.Parameters.AddWithValue("@companyx", companyx & "")
                command.Parameters.AddWithValue("@companyxgroup", companyxgroup & "")
                reader = command.ExecuteReader
                command.CommandTimeout = 0
                conn.Dispose()


                Beep()
                ' If delete_stock is already running, no second start is needed: its completed
                ' handler restarts it while reverse_sales stays ticked.
                If delete_stock.IsBusy = True Then
                    Exit Sub
                Else

                    delete_stock.RunWorkerAsync()

                    Exit Sub
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same three-id pattern as the upload worker. Each non-empty id is placed in
    ''' varcompanyxid2_reverse_deleted_stock before reverse_deleted_stock is called, and any
    ''' exception ends the pass silently.
    ''' </summary>
    Private Sub delete_stock_DoWork(sender As Object, e As DoWorkEventArgs) Handles delete_stock.DoWork
        Try
            Dim startcount As Integer = 1


            For startcount = 1 To 3

                If (startcount = 1) Then

                    varcompanyxid2_reverse_deleted_stock = varcompanyxid2

                    If varcompanyxid2_reverse_deleted_stock = "" Then
                    Else
                        reverse_deleted_stock()
                    End If

                End If



                If (startcount = 2) Then

                    varcompanyxid2_reverse_deleted_stock = varcompanyxid3

                    If varcompanyxid2_reverse_deleted_stock = "" Then
                    Else
                        reverse_deleted_stock()
                    End If

                End If

                If (startcount = 3) Then

                    varcompanyxid2_reverse_deleted_stock = varcompanyxid4

                    If varcompanyxid2_reverse_deleted_stock = "" Then
                    Else
                        reverse_deleted_stock()
                    End If

                End If


            Next

        Catch ex As Exception

        End Try
    End Sub

    Private Sub delete_stock_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles delete_stock.RunWorkerCompleted
        Try
            ' The restart keeps the reverse-deleted-stock pass running continuously while
            ' reverse_sales is ticked.
            If delete_stock.IsBusy = True OrElse reverse_sales.Checked = False Then
                Exit Sub
            Else
                delete_stock.RunWorkerAsync()
                Exit Sub
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The wipe goes ahead only if the password table has a row for varcompanyxid2 with username
    ''' Administrator and the typed password. Even then, the user must answer Yes to three identical
    ''' prompts, and any No exits before anything is cancelled or deleted.
    ''' </summary>
    Private Sub Button10_Click_1(sender As Object, e As EventArgs) Handles Button10.Click

        Try

            Dim conn As New SqlClient.SqlConnection(strconnection)
            conn.Open()
            Dim sqlquery As String = "select * from password where companyxid =@companyxid and username ='Administrator' and password=@password"
            Dim command As SqlClient.SqlCommand
            Dim reader As SqlClient.SqlDataReader
            command = New SqlClient.SqlCommand(sqlquery, conn)
            command.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
            command.Parameters.AddWithValue("@password", txtpassword.Text & "")
            reader = command.ExecuteReader
            If reader.Read Then
                ' The lookup connection is closed before the prompts, so it is not held open while
                ' the dialogs wait. The Close after End If repeats this on every path, and calling
                ' Close on a connection that is already closed has no effect.
                conn.Close()

                If MsgBox("Do you want to empty all records on the cloud", MsgBoxStyle.Question + vbYesNo, "Duplicate Records") = MsgBoxResult.No Then

                    Exit Sub

                End If


                If MsgBox("Do you want to empty all records on the cloud", MsgBoxStyle.Question + vbYesNo, "Duplicate Records") = MsgBoxResult.No Then


                    Exit Sub
                End If

                If MsgBox("Do you want to empty all records on the cloud", MsgBoxStyle.Question + vbYesNo, "Duplicate Records") = MsgBoxResult.No Then

                    Exit Sub

                End If

                ' These calls only request cancellation and return at once. The workers may still
                ' be in a pass when delete_all_online runs below.
                printsave_backgroundworker.CancelAsync()
                upload_inventory_summary.CancelAsync()
                download_inventory.CancelAsync()
                company_info_upload.CancelAsync()
                Upload_user.CancelAsync()
                download_new_stock.CancelAsync()
                download_sales.CancelAsync()




                Using sqlconnection As New SqlClient.SqlConnection(connection_setting("sql.example/cloud_db"))

                    sqlconnection.Open()

                    ' No parameters are added, so this code does not limit the stored procedure to
                    ' any company id.
                    Using SqlCommand As New SqlClient.SqlCommand("delete_all_online", sqlconnection)
                        SqlCommand.CommandType = CommandType.StoredProcedure
                        SqlCommand.ExecuteNonQuery()
                        SqlCommand.CommandTimeout = 0
                        sqlconnection.Close()
                    End Using

                End Using

                MsgBox("SQL querry executed successfuly")

            End If
            conn.Close()

        Catch ex As Exception
            ' Any failure in this handler shows the same message, whether it comes from the
            ' password lookup or from the stored procedure.
            MsgBox("Error running transactions, please try again")
        End Try

    End Sub

    ''' <summary>
    ''' Sends the low-stock report from varmail to varemail, with _varemailcontent as the body, to
    ''' one host on ports 8889, 25 and 587 in that order. A later port is tried only when the
    ''' earlier attempt threw before Send succeeded. Example subject: varcompanyxid3 "B2" and
    ''' ucn.Text "X" give "B2 X  Low stock report ", with two spaces before "Low" because " " is
    ''' followed by " Low stock report ".
    ''' </summary>
    Public Sub sendmail()
        ' Set once the report has gone out, so a later failure sends it on no other port.
        Dim sent As Boolean = False
        Try
            Using smtp As New SmtpClient
                Dim mail As New MailMessage

                'smtp client begins here
                Dim username As String = varmail
                Dim password As String = varpassword

                smtp.DeliveryMethod = SmtpDeliveryMethod.Network
                smtp.UseDefaultCredentials = False
                smtp.Credentials = New Net.NetworkCredential(username, password)
                ' With EnableSsl, SmtpClient connects in plain text and then upgrades the session
                ' through STARTTLS, so each port tried must support that command.
                smtp.Port = 8889
                smtp.EnableSsl = True
                smtp.Host = "mail.vendor.example"

                'Message begins here

                mail = New MailMessage()
                mail.From = New MailAddress(varmail)
                mail.To.Add(varemail)
                mail.Body = _varemailcontent
                mail.Subject = varcompanyxid3 & " " & ucn.Text & " " & " Low stock report "

                'send and save message

                smtp.Send(mail)
                sent = True
                ' The message box blocks until it is dismissed, so updatemail runs only after the
                ' user closes it.
                MsgBox("1b")
                updatemail()
            End Using

        Catch ex As Exception
            ' Anything thrown after smtp.Send in the first attempt, including from the message box
            ' or updatemail, also lands here; the mail already sent is not sent again.
            If sent Then Exit Sub
            Try
                Using smtp As New SmtpClient
                    Dim mail As New MailMessage

                    'smtp client begins here
                    Dim username As String = varmail
                    Dim password As String = varpassword

                    smtp.DeliveryMethod = SmtpDeliveryMethod.Network
                    smtp.UseDefaultCredentials = False
                    smtp.Credentials = New Net.NetworkCredential(username, password)
                    smtp.Port = 25
                    smtp.EnableSsl = True
                    smtp.Host = "mail.vendor.example"

                    'Message begins here

                    mail = New MailMessage()
                    mail.From = New MailAddress(varmail)
                    mail.To.Add(varemail)
                    mail.Body = _varemailcontent
                    mail.Subject = varcompanyxid3 & " " & ucn.Text & " " & " Low stock report "

                    'send and save message

                    smtp.Send(mail)
                    sent = True
                    MsgBox("2b")
                    updatemail()
                End Using

            Catch exc As Exception
                If sent Then Exit Sub
                ' Unlike the first two attempts, this one neither sets sent nor shows a box, and
                ' its failure is swallowed. If the report fails on all three ports, updatemail is
                ' never called and the mailer rows stay 'Not Sent'.
                Try
                    Using smtp As New SmtpClient
                        Dim mail As New MailMessage

                        'smtp client begins here
                        Dim username As String = varmail
                        Dim password As String = varpassword

                        smtp.DeliveryMethod = SmtpDeliveryMethod.Network
                        smtp.UseDefaultCredentials = False
                        smtp.Credentials = New Net.NetworkCredential(username, password)
                        smtp.Port = 587
                        smtp.EnableSsl = True
                        smtp.Host = "mail.vendor.example"

                        'Message begins here

                        mail = New MailMessage()
                        mail.From = New MailAddress(varmail)
                        mail.To.Add(varemail)
                        mail.Body = _varemailcontent
                        mail.Subject = varcompanyxid3 & " " & ucn.Text & " " & " Low stock report "

                        'send and save message

                        smtp.Send(mail)
                        updatemail()
                    End Using

                Catch exceptionLast As Exception

                End Try
            End Try



        End Try
    End Sub

    ''' <summary>
    ''' Marks as 'done' the arcadia_acct_invoice3_mailer rows for varcompanyxid2 whose email_status
    ''' is 'Not Sent' and whose printer_status is 'batch'. There is no Try here, so an error reaches
    ''' sendmail's Catch, where sent is already True and no resend happens.
    ''' </summary>
    Public Sub updatemail()

        Dim conn As New SqlClient.SqlConnection(strconnection)
        conn.Open()
        Dim sqlquery As String = "update arcadia_acct_invoice3_mailer set email_status='done' where companyxid =@companyxid and email_status ='Not Sent' and printer_status ='batch' "
        Dim command As SqlClient.SqlCommand
        command = New SqlClient.SqlCommand(sqlquery, conn)
        command.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
        command.ExecuteNonQuery()
        command.CommandTimeout = 0
        conn.Dispose()

    End Sub


    ''' <summary>
    ''' low_stock returns a Task. Blocking on it keeps the work on this worker thread, and a fault
    ''' comes back as an AggregateException in e.Error, which the completed handler does not read.
    ''' </summary>
    Private Sub bg_low_stock_DoWork(sender As Object, e As DoWorkEventArgs) Handles bg_low_stock.DoWork

        ' Waits for the whole pass, so the restart below does not overlap a pass still sending.
        low_stock().Wait()


    End Sub

    Private Sub bg_low_stock_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bg_low_stock.RunWorkerCompleted
        ' The worker is already idle when this event is raised. Restarting here makes the
        ' low-stock check run continuously while check_low_stock is ticked.
        If check_low_stock.Checked Then bg_low_stock.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Saves and clears a 'check_low_stock' account_usersettings row in the same delete-then-insert
    ''' way as reverse_sales. Unticking requests cancellation of bg_low_stock, and its completed
    ''' handler then stops restarting it.
    ''' </summary>
    Private Sub check_low_stock_CheckedChanged(sender As Object, e As EventArgs) Handles check_low_stock.CheckedChanged
        Try

            If check_low_stock.Checked = False Then


                bg_low_stock.CancelAsync()
                'delete
                Dim conndelete As New SqlClient.SqlConnection(strconnection)
                conndelete.Open()
                Dim sqlqueryupdate As String = "delete from account_usersettings where companyxid =@companyxid and location ='check_low_stock' "
                Dim command4 As SqlClient.SqlCommand
                command4 = New SqlClient.SqlCommand(sqlqueryupdate, conndelete)
                command4.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                command4.ExecuteNonQuery()
                command4.CommandTimeout = 0
                conndelete.Dispose()

            Else

                'delete
                Dim conndelete As New SqlClient.SqlConnection(strconnection)
                conndelete.Open()
                Dim sqlqueryupdate As String = "delete from account_usersettings where companyxid =@companyxid and location ='check_low_stock' "
                Dim command4 As SqlClient.SqlCommand
                command4 = New SqlClient.SqlCommand(sqlqueryupdate, conndelete)
                command4.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                command4.ExecuteNonQuery()
                command4.CommandTimeout = 0
                conndelete.Dispose()


                Dim conn As New SqlClient.SqlConnection(strconnection)
                conn.Open()
                Dim sqlquery As String = "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@homepage,'check_low_stock',@companyxid,@companyx,@companyxgroup)"
                Dim command As SqlClient.SqlCommand
                Dim reader As SqlClient.SqlDataReader
                command = New SqlClient.SqlCommand(sqlquery, conn)
                command.Parameters.AddWithValue("@homepage", ucn.Text & "")
                command.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
                command.Parameters.AddWithValue("@companyx", companyx & "")
                command.Parameters.AddWithValue("@companyxgroup", companyxgroup & "")
                reader = command.ExecuteReader
                command.CommandTimeout = 0
                conn.Dispose()


                Beep()
                If check_low_stock.Checked = False Then
                    Exit Sub
                Else

                    ' There is no IsBusy test here. If the box is ticked again while a pass is
                    ' still running, RunWorkerAsync throws and the empty Catch hides it, but the
                    ' running worker's completed handler restarts it anyway because the box is
                    ' ticked.
                    bg_low_stock.RunWorkerAsync()


                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same three-id pattern. Each non-empty id is placed in varcompanyxid2_first_download_bulk
    ''' before first_download_bulk is called.
    ''' </summary>
    Private Sub download_inventory_new_DoWork(sender As Object, e As DoWorkEventArgs) Handles download_inventory_new.DoWork
        Try


            Dim startcount As Integer = 1


            For startcount = 1 To 3

                If (startcount = 1) Then

                    varcompanyxid2_first_download_bulk = varcompanyxid2

                    If varcompanyxid2_first_download_bulk = "" Then
                    Else
                        first_download_bulk()
                    End If

                End If



                If (startcount = 2) Then

                    varcompanyxid2_first_download_bulk = varcompanyxid3

                    If varcompanyxid2_first_download_bulk = "" Then
                    Else
                        first_download_bulk()
                    End If

                End If

                If (startcount = 3) Then

                    varcompanyxid2_first_download_bulk = varcompanyxid4

                    If varcompanyxid2_first_download_bulk = "" Then
                    Else
                        first_download_bulk()
                    End If

                End If


            Next

        Catch ex As Exception

        End Try
    End Sub

    Private Sub download_inventory_new_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles download_inventory_new.RunWorkerCompleted

        ' No checkbox is consulted, so once this worker has been started it restarts after every
        ' pass. Nothing in this handler or in DoWork ever ends the loop.
        If download_inventory_new.IsBusy = True Then
            Exit Sub
        Else
            download_inventory_new.RunWorkerAsync()
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Runs on both ticking and unticking. Unticking still starts the worker if it is idle, but
    ''' bulk_inventory_download_sub returns at once while the box is unticked.
    ''' </summary>
    Private Sub btn_bulk_download_inventory_CheckedChanged(sender As Object, e As EventArgs) Handles btn_bulk_download_inventory.CheckedChanged

        Try


            ' This switches off the cross-thread check for every control in the process. That lets
            ' worker threads read ucn.Text and checkbox states directly.
            Control.CheckForIllegalCrossThreadCalls = False

            If bgw_bulk_inventory_download_sub.IsBusy = True Then
                Exit Sub
            Else

                bgw_bulk_inventory_download_sub.RunWorkerAsync()

            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub btn_download_inventory_CheckedChanged(sender As Object, e As EventArgs) Handles btn_download_inventory.CheckedChanged


    End Sub

    ''' <summary>
    ''' Has no Try, because bulk_inventory_download_sub catches its own exceptions. Each non-empty
    ''' id is placed in varcompanyxid2_bulk_inventory_download_sub before the call.
    ''' </summary>
    Private Sub bgw_bulk_inventory_download_sub_DoWork(sender As Object, e As DoWorkEventArgs) Handles bgw_bulk_inventory_download_sub.DoWork

        Dim startcount As Integer = 1


        For startcount = 1 To 3

            If (startcount = 1) Then

                varcompanyxid2_bulk_inventory_download_sub = varcompanyxid2

                If varcompanyxid2_bulk_inventory_download_sub = "" Then
                Else
                    bulk_inventory_download_sub()
                End If

            End If



            If (startcount = 2) Then

                varcompanyxid2_bulk_inventory_download_sub = varcompanyxid3

                If varcompanyxid2_bulk_inventory_download_sub = "" Then
                Else
                    bulk_inventory_download_sub()
                End If

            End If

            If (startcount = 3) Then

                varcompanyxid2_bulk_inventory_download_sub = varcompanyxid4

                If varcompanyxid2_bulk_inventory_download_sub = "" Then
                Else
                    bulk_inventory_download_sub()
                End If

            End If


        Next

    End Sub

    ''' <summary>
    ''' For the company in varcompanyxid2_bulk_inventory_download_sub, asks the cloud database
    ''' through fileupload_checkinventory whether there is work for ucn.Text. It then records the
    ''' internet value with one of two update procedures and bulk-copies the rows from
    ''' fileupload_inventory_search into the local payroll_accountchart_accountid table. After that
    ''' it runs fileupload_inventoryForLoad on the cloud and fileupload_inventoryInternet locally.
    ''' If the check returns no row, nothing is changed.
    ''' </summary>
    Public Sub bulk_inventory_download_sub()
        ' Closed in Finally, so a pass that fails leaves none of its connections open.
        Dim conn, conn2, conn3, conninvt, connki As System.Data.SqlClient.SqlConnection
        Try

            Control.CheckForIllegalCrossThreadCalls = False

            ' The checkbox is read on every call, so unticking it turns each later pass into an
            ' immediate return while the worker keeps looping.
            If btn_bulk_download_inventory.Checked = True Then


                conn = New System.Data.SqlClient.SqlConnection(connection_setting("sql.example/cloud_db"))
                conn.Open()
                Dim reader As SqlClient.SqlDataReader
                Dim command As SqlClient.SqlCommand
                command = New SqlClient.SqlCommand("fileupload_checkinventory", conn)
                Dim reader2 As SqlClient.SqlDataReader
                Dim command2 As SqlClient.SqlCommand

                command.CommandType = CommandType.StoredProcedure
                command.Parameters.Add("@CompanyXID", SqlDbType.VarChar).Value = varcompanyxid2_bulk_inventory_download_sub
                command.Parameters.Add("@InternetSearch", SqlDbType.VarChar).Value = ucn.Text
                reader = command.ExecuteReader


                If reader.Read = True Then


                    ' Example: if internet is NULL, forglobalucn becomes "" and
                    ' fileupload_updateinventory runs. If it holds a value, that value goes into
                    ' forglobalucn and is passed to fileupload_updateinventory2. Both branches
                    ' assign forglobalucn before it is used.
                    If IsDBNull(reader("internet")) Then

                        forglobalucn = ""

                        Using sqlconnection As New SqlClient.SqlConnection(connection_setting("sql.example/cloud_db"))

                            sqlconnection.Open()

                            Using SqlCommand As New SqlClient.SqlCommand("fileupload_updateinventory", sqlconnection)
                                SqlCommand.CommandType = CommandType.StoredProcedure
                                SqlCommand.Parameters.Add("@UCN", SqlDbType.VarChar).Value = ucn.Text
                                SqlCommand.Parameters.Add("@CompanyXID", SqlDbType.VarChar).Value = varcompanyxid2_bulk_inventory_download_sub
                                SqlCommand.Parameters.Add("@ForGlobalUCN", SqlDbType.VarChar).Value = forglobalucn
                                SqlCommand.ExecuteNonQuery()
                                sqlconnection.Close()
                            End Using

                        End Using
                    Else

                        forglobalucn = reader("internet")

                        Using sqlconnection As New SqlClient.SqlConnection(connection_setting("sql.example/cloud_db"))

                            sqlconnection.Open()

                            Using SqlCommand As New SqlClient.SqlCommand("fileupload_updateinventory2", sqlconnection)
                                SqlCommand.CommandType = CommandType.StoredProcedure
                                SqlCommand.Parameters.Add("@UCN", SqlDbType.VarChar).Value = ucn.Text
                                SqlCommand.Parameters.Add("@CompanyXID", SqlDbType.VarChar).Value = varcompanyxid2_bulk_inventory_download_sub
                                SqlCommand.Parameters.Add("@ForGlobalUCN", SqlDbType.VarChar).Value = forglobalucn
                                SqlCommand.ExecuteNonQuery()
                                sqlconnection.Close()
                            End Using

                        End Using
                    End If

                    ' The reader on conn is still open at this point. Without MARS, a
                    ' SqlConnection allows only one open reader, so the search procedure needs its
                    ' own connection, conn2.
                    conn2 = New System.Data.SqlClient.SqlConnection(connection_setting("sql.example/cloud_db"))
                    conn2.Open()
                    command2 = New SqlClient.SqlCommand("fileupload_inventory_search", conn2)

                    command2.CommandType = CommandType.StoredProcedure
                    command2.Parameters.Add("@CompanyXID", SqlDbType.VarChar).Value = varcompanyxid2_bulk_inventory_download_sub
                    command2.Parameters.Add("@UCN", SqlDbType.VarChar).Value = ucn.Text

                    ' conn3 uses strconnection rather than the cloud setting, so the bulk copy
                    ' moves rows from the cloud database into the local one.
                    conn3 = New SqlClient.SqlConnection(strconnection)
                    conn3.Open()

                    ' create your bulk copy object 
                    Using copy As New SqlClient.SqlBulkCopy(conn3)

                        ' No ColumnMappings are added, so SqlBulkCopy matches the source columns
                        ' to the destination columns by position. The procedure's column order
                        ' must therefore match the table's.
                        copy.DestinationTableName = "payroll_accountchart_accountid"
                        reader2 = command2.ExecuteReader
                        ' No transaction option is set, so batches written before a failure stay in
                        ' the table; the rows stay claimed and come down again with the rows of a
                        ' later pass that claims more, and fileupload_inventoryInternet then removes
                        ' the older copies.
                        copy.BatchSize = 500
                        copy.WriteToServer(reader2)
                        reader2.Close()
                        conn3.Close()

                        ' The two follow-up procedures run only after WriteToServer returns. A
                        ' copy error skips both through the Catch, which writes it to the console.
                        conninvt = New System.Data.SqlClient.SqlConnection(connection_setting("sql.example/cloud_db"))
                        conninvt.Open()
                        Dim commandinvt As SqlClient.SqlCommand
                        commandinvt = New SqlClient.SqlCommand("fileupload_inventoryForLoad", conninvt)
                        commandinvt.CommandType = CommandType.StoredProcedure
                        commandinvt.Parameters.Add("@CompanyXID", SqlDbType.VarChar).Value = varcompanyxid2_bulk_inventory_download_sub
                        commandinvt.Parameters.Add("@ForLoad", SqlDbType.VarChar).Value = ucn.Text
                        commandinvt.ExecuteNonQuery()
                        commandinvt.CommandTimeout = 0
                        conninvt.Close()

                        ' This step runs on strconnection, the same database the bulk copy filled,
                        ' while the step before it runs on the cloud connection.
                        connki = New SqlClient.SqlConnection(strconnection)
                        connki.Open()
                        commandinvt = New SqlClient.SqlCommand("fileupload_inventoryInternet", connki)
                        commandinvt.CommandType = CommandType.StoredProcedure
                        commandinvt.Parameters.Add("@CompanyXID", SqlDbType.VarChar).Value = varcompanyxid2_bulk_inventory_download_sub
                        commandinvt.Parameters.Add("@UCN", SqlDbType.VarChar).Value = ucn.Text
                        commandinvt.ExecuteNonQuery()
                        commandinvt.CommandTimeout = 0
                        connki.Close()


                    End Using


                    ' Clears the shared field after the pass. An exception skips this reset, but
                    ' the next pass assigns the field before using it.
                    forglobalucn = ""

                    conn2.Close()


                End If

                conn.Close()

            End If

        Catch ex As Exception
            ' The error is only written to the console. The worker then completes as if the pass
            ' had succeeded, and the completed handler restarts it.
            Console.WriteLine("An error occurred: " & ex.Message)
        Finally
            dispose_connections(conn, conn2, conn3, conninvt, connki)
        End Try

    End Sub

    Private Sub bgw_bulk_inventory_download_sub_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgw_bulk_inventory_download_sub.RunWorkerCompleted
        Try


            ' The restart does not depend on btn_bulk_download_inventory, so the loop keeps going
            ' after the box is unticked, doing no work on each pass.
            If bgw_bulk_inventory_download_sub.IsBusy = True Then
                Exit Sub
            Else
                bgw_bulk_inventory_download_sub.RunWorkerAsync()
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub companyxid3_TextChanged(sender As Object, e As EventArgs) Handles companyxid3.TextChanged

    End Sub

    Private Sub companyxid2_TextChanged(sender As Object, e As EventArgs) Handles companyxid2.TextChanged

    End Sub

    Private Sub MenuStrip1_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles MenuStrip1.ItemClicked

    End Sub

    Private Sub ToolStripButton4_Click(sender As Object, e As EventArgs) Handles ToolStripButton4.Click

    End Sub

    ''' <summary>
    ''' Saves and clears a 'check_change_price' account_usersettings row and starts or cancels
    ''' change_price, in the same way as reverse_sales. This handler has no Try, so a database error
    ''' here escapes the event handler.
    ''' </summary>
    Private Sub chprice_CheckedChanged(sender As Object, e As EventArgs) Handles chprice.CheckedChanged
        If chprice.Checked = False Then

            change_price.CancelAsync()

            'delete
            Dim conndelete2 As New SqlClient.SqlConnection(strconnection)
            conndelete2.Open()
            Dim sqlqueryupdate2 As String = "delete from account_usersettings where companyxid =@companyxid and location ='check_change_price' "
            Dim command5 As SqlClient.SqlCommand
            command5 = New SqlClient.SqlCommand(sqlqueryupdate2, conndelete2)
            command5.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
            command5.ExecuteNonQuery()
            command5.CommandTimeout = 0
            conndelete2.Dispose()

        Else

            ' Sets the shared forbackgroundcheck field to "yes" before the settings row is
            ' replaced.
            forbackgroundcheck = "yes"

            'delete
            Dim conndelete2 As New SqlClient.SqlConnection(strconnection)
            conndelete2.Open()
            Dim sqlqueryupdate2 As String = "delete from account_usersettings where companyxid =@companyxid and location ='check_change_price' "
            Dim command5 As SqlClient.SqlCommand
            command5 = New SqlClient.SqlCommand(sqlqueryupdate2, conndelete2)
            command5.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
            command5.ExecuteNonQuery()
            command5.CommandTimeout = 0
            conndelete2.Dispose()


            Dim conn As New SqlClient.SqlConnection(strconnection)
            conn.Open()
            Dim sqlquery As String = "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@homepage,'check_change_price',@companyxid,@companyx,@companyxgroup)"
            Dim command As SqlClient.SqlCommand
            Dim reader As SqlClient.SqlDataReader
            command = New SqlClient.SqlCommand(sqlquery, conn)
            command.Parameters.AddWithValue("@homepage", ucn.Text & "")
            command.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
            command.Parameters.AddWithValue("@companyx", companyx & "")
            command.Parameters.AddWithValue("@companyxgroup", companyxgroup & "")
            reader = command.ExecuteReader
            command.CommandTimeout = 0
            conn.Dispose()


            Beep()
            ' If change_price is already busy, no second start is made and the running worker is
            ' left as it is.
            If change_price.IsBusy = True Then
                Exit Sub
            Else

                change_price.RunWorkerAsync()

                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as chprice_CheckedChanged, but it uses location 'check_change_price2' and the
    ''' change_price2 worker. It also has no Try around its database calls.
    ''' </summary>
    Private Sub chprice2_CheckedChanged(sender As Object, e As EventArgs) Handles chprice2.CheckedChanged
        If chprice2.Checked = False Then

            change_price2.CancelAsync()

            'delete
            Dim conndelete2 As New SqlClient.SqlConnection(strconnection)
            conndelete2.Open()
            Dim sqlqueryupdate2 As String = "delete from account_usersettings where companyxid =@companyxid and location ='check_change_price2' "
            Dim command5 As SqlClient.SqlCommand
            command5 = New SqlClient.SqlCommand(sqlqueryupdate2, conndelete2)
            command5.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
            command5.ExecuteNonQuery()
            command5.CommandTimeout = 0
            conndelete2.Dispose()

        Else

            forbackgroundcheck = "yes"

            'delete
            Dim conndelete2 As New SqlClient.SqlConnection(strconnection)
            conndelete2.Open()
            Dim sqlqueryupdate2 As String = "delete from account_usersettings where companyxid =@companyxid and location ='check_change_price2' "
            Dim command5 As SqlClient.SqlCommand
            command5 = New SqlClient.SqlCommand(sqlqueryupdate2, conndelete2)
            command5.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
            command5.ExecuteNonQuery()
            command5.CommandTimeout = 0
            conndelete2.Dispose()


            Dim conn As New SqlClient.SqlConnection(strconnection)
            conn.Open()
            Dim sqlquery As String = "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@homepage,'check_change_price2',@companyxid,@companyx,@companyxgroup)"
            Dim command As SqlClient.SqlCommand
            Dim reader As SqlClient.SqlDataReader
            command = New SqlClient.SqlCommand(sqlquery, conn)
            command.Parameters.AddWithValue("@homepage", ucn.Text & "")
            command.Parameters.AddWithValue("@companyxid", varcompanyxid2 & "")
            command.Parameters.AddWithValue("@companyx", companyx & "")
            command.Parameters.AddWithValue("@companyxgroup", companyxgroup & "")
            reader = command.ExecuteReader
            command.CommandTimeout = 0
            conn.Dispose()


            Beep()
            If change_price2.IsBusy = True Then
                Exit Sub
            Else

                change_price2.RunWorkerAsync()

                Exit Sub
            End If
        End If
    End Sub

End Class
