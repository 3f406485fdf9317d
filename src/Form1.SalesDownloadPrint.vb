' Fetches one pending reprint row for the current company from SQL Server, copies its columns into
' form-level fields, and then calls update_inventory_qty_and_insert_sales_print while those fields
' still hold that row. A background worker handles the DoWork of both download_sales and
' first_download_sales_bw by running downloadsales_main and then downloadsales_main_print. When
' download_sales finishes, download_new_stock is started. Two toolbar handlers show the settings
' panels behind a password check and start the refresh_saleslist worker. The handlers catch
' exceptions and drop them, so a failure ends that step without any message to the user.
Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles at most one row per call, and only the first row the reader returns. If no row
    ''' matches, no field changes and the follow-up method is not called. varcompanyxid2 is both the
    ''' filter going into the query and one of the fields read back out of it, so it must be set
    ''' before the first call.
    ''' </summary>
    Public Sub downloadsales_main_print()
        Dim conn As SqlConnection = Nothing
        Try
            ' Turns off the cross-thread check for the whole process. Without this, reading
            ' ucn.Text from the worker thread would throw InvalidOperationException. The setting
            ' stays off after this method returns.
            Control.CheckForIllegalCrossThreadCalls = False
            ' conn is declared outside the Try so the Finally can close it. If the constructor or
            ' Open throws, the Nothing check keeps Close from being called on an object that does
            ' not exist.
            conn = New SqlConnection(connection_setting("sqlserver.example/sales_db"))
            conn.Open()
            Dim cmd0 As SqlCommand
            Dim DataReader0 As SqlDataReader
            Dim sql1 As String
            ' A row qualifies when the ucn text is not one of the space-separated words of its
            ' internet column, or that column is NULL.
            ' Only the first row returned is used, and there is no ORDER BY, so the server decides
            ' which pending row comes first.
            sql1 = "Select * from arcadia_acct_invoice3_reprint where companyxid = @companyxid and  ((' ' + internet + ' ' NOT LIKE '% ' + @ucn + ' %' AND @ucn <> '') OR internet IS NULL)"
            cmd0 = New SqlCommand(sql1, conn)
            ' If(x, "") turns a Nothing field into an empty string. An ADO.NET parameter whose
            ' value is Nothing counts as not supplied and makes the command fail.
            cmd0.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            ' Example: internet "A1 B2" with ucn "B2" gives ' A1 B2 ' LIKE '% B2 %', so the row is
            ' skipped. With ucn "B" there is no match, so the row qualifies. An empty ucn makes
            ' the first branch false, which leaves only rows whose internet is NULL.
            cmd0.Parameters.AddWithValue("@ucn", If(ucn.Text, ""))
            ' The reader stays open for the rest of the method, including during the follow-up
            ' call. It is released only when Close runs in the Finally.
            DataReader0 = cmd0.ExecuteReader()

            ' Read is called once, so any further qualifying rows wait for a later call to this
            ' method.
            If DataReader0.Read Then
                ' A NULL column sets the field to Nothing, so it keeps nothing an earlier row
                ' stored there. Values are converted to String by VB's implicit conversion, so any
                ' numeric or date columns arrive in the current culture's format.
                If IsDBNull(DataReader0("sn")) Then
                    sn2 = Nothing
                Else
                    ' Each column below is read twice by name: once for the NULL test and once for
                    ' the value. Renaming a column in the table breaks that pair with an
                    ' IndexOutOfRangeException, which the Catch below swallows.
                    sn2 = DataReader0("sn")
                End If
                ' This is the only field whose NULL branch is empty, so a NULL would keep the
                ' company already stored. The query already required companyxid to equal this
                ' field, so this normally writes back the same value.
                If IsDBNull(DataReader0("companyxid")) Then
                Else
                    varcompanyxid2 = DataReader0("companyxid")
                End If
                If IsDBNull(DataReader0("companyx")) Then
                    companyx = Nothing
                Else
                    companyx = DataReader0("companyx")
                End If
                If IsDBNull(DataReader0("companyxgroup")) Then
                    companyxgroup = Nothing
                Else
                    companyxgroup = DataReader0("companyxgroup")
                End If
                If IsDBNull(DataReader0("expensenumber")) Then
                    expensenumber = Nothing
                Else
                    expensenumber = DataReader0("expensenumber")
                End If
                If IsDBNull(DataReader0("inventory")) Then
                    inventory = Nothing
                Else
                    inventory = DataReader0("inventory")
                End If
                If IsDBNull(DataReader0("forload")) Then
                    forload = Nothing
                Else
                    forload = DataReader0("forload")
                End If

                If IsDBNull(DataReader0("mainsn2")) Then
                    mainsn2 = Nothing
                Else
                    mainsn2 = DataReader0("mainsn2")
                End If
                If IsDBNull(DataReader0("mainsn")) Then
                    mainsn = Nothing
                Else
                    mainsn = DataReader0("mainsn")
                End If
                If IsDBNull(DataReader0("withholding")) Then
                    withholding = Nothing
                Else
                    withholding = DataReader0("withholding")
                End If

                If IsDBNull(DataReader0("contactperson")) Then
                    contactperson = Nothing
                Else
                    contactperson = DataReader0("contactperson")
                End If
                If IsDBNull(DataReader0("picturecode")) Then
                    picturecode = Nothing
                Else
                    picturecode = DataReader0("picturecode")
                End If
                If IsDBNull(DataReader0("otherinvoicenumber")) Then
                    otherinvoicenumber = Nothing
                Else
                    otherinvoicenumber = DataReader0("otherinvoicenumber")
                End If
                If IsDBNull(DataReader0("incomedescription")) Then
                    incomedescription = Nothing
                Else
                    incomedescription = DataReader0("incomedescription")
                End If
                If IsDBNull(DataReader0("dmonth")) Then
                    dmonth = Nothing
                Else
                    dmonth = DataReader0("dmonth")
                End If
                If IsDBNull(DataReader0("dyear")) Then
                    dyear = Nothing
                Else
                    dyear = DataReader0("dyear")
                End If
                If IsDBNull(DataReader0("incomeaccount")) Then
                    incomeaccount = Nothing
                Else
                    incomeaccount = DataReader0("incomeaccount")
                End If
                If IsDBNull(DataReader0("account_type")) Then
                    account_type = Nothing
                Else
                    account_type = DataReader0("account_type")
                End If
                If IsDBNull(DataReader0("account_description")) Then
                    account_description = Nothing
                Else
                    account_description = DataReader0("account_description")
                End If
                If IsDBNull(DataReader0("account_no")) Then
                    account_no = Nothing
                Else
                    account_no = DataReader0("account_no")
                End If
                If IsDBNull(DataReader0("status")) Then
                    status = Nothing
                Else
                    status = DataReader0("status")
                End If
                If IsDBNull(DataReader0("last_item")) Then
                    last_item = Nothing
                Else
                    last_item = DataReader0("last_item")
                End If
                If IsDBNull(DataReader0("last_title")) Then
                    last_title = Nothing
                Else
                    last_title = DataReader0("last_title")
                End If
                If IsDBNull(DataReader0("last_dgroup")) Then
                    last_dgroup = Nothing
                Else
                    last_dgroup = DataReader0("last_dgroup")
                End If
                If IsDBNull(DataReader0("clientcode")) Then
                    clientcode = Nothing
                Else
                    clientcode = DataReader0("clientcode")
                End If
                If IsDBNull(DataReader0("expatriates")) Then
                    expatriates = Nothing
                Else
                    expatriates = DataReader0("expatriates")
                End If
                If IsDBNull(DataReader0("nationality")) Then
                    nationality = Nothing
                Else
                    nationality = DataReader0("nationality")
                End If
                If IsDBNull(DataReader0("subfileno")) Then
                    subfileno = Nothing
                Else
                    subfileno = DataReader0("subfileno")
                End If
                If IsDBNull(DataReader0("users")) Then
                    users = Nothing
                Else
                    users = DataReader0("users")
                End If

                If IsDBNull(DataReader0("title")) Then
                    title = Nothing
                Else
                    title = DataReader0("title")
                End If
                If IsDBNull(DataReader0("dgroup")) Then
                    dgroup = Nothing
                Else
                    dgroup = DataReader0("dgroup")
                End If
                ' This is the only field that gets an empty string instead of Nothing on NULL.
                ' VB's = treats the two the same, but IsNothing, .Length and other member calls do
                ' not.
                If IsDBNull(DataReader0("item")) Then
                    item = ""
                Else
                    item = DataReader0("item")
                End If
                If IsDBNull(DataReader0("unitqty")) Then
                    unitqty = Nothing
                Else
                    unitqty = DataReader0("unitqty")
                End If
                If IsDBNull(DataReader0("description")) Then
                    description = Nothing
                Else
                    description = DataReader0("description")
                End If
                If IsDBNull(DataReader0("unitprice")) Then
                    unitprice = Nothing
                Else
                    unitprice = DataReader0("unitprice")
                End If
                If IsDBNull(DataReader0("tax")) Then
                    tax = Nothing
                Else
                    tax = DataReader0("tax")
                End If
                If IsDBNull(DataReader0("incometype")) Then
                    incometype = Nothing
                Else
                    incometype = DataReader0("incometype")
                End If
                If IsDBNull(DataReader0("groupname")) Then
                    groupname = Nothing
                Else
                    groupname = DataReader0("groupname")
                End If
                If IsDBNull(DataReader0("amount")) Then
                    amount = Nothing
                Else
                    amount = DataReader0("amount")
                End If
                If IsDBNull(DataReader0("officer")) Then
                    officer = Nothing
                Else
                    officer = DataReader0("officer")
                End If
                If IsDBNull(DataReader0("subtotal")) Then
                    subtotal = Nothing
                Else
                    subtotal = DataReader0("subtotal")
                End If

                If IsDBNull(DataReader0("totalvat")) Then
                    totalvat = Nothing
                Else
                    totalvat = DataReader0("totalvat")
                End If
                If IsDBNull(DataReader0("amountinwords")) Then
                    amountinwords = Nothing
                Else
                    amountinwords = DataReader0("amountinwords")
                End If
                If IsDBNull(DataReader0("invoicenote")) Then
                    invoicenote = Nothing
                Else
                    invoicenote = DataReader0("invoicenote")
                End If
                If IsDBNull(DataReader0("previousbalance")) Then
                    previousbalance = Nothing
                Else
                    previousbalance = DataReader0("previousbalance")
                End If
                If IsDBNull(DataReader0("invoiceno")) Then
                    invoiceno = Nothing
                Else
                    invoiceno = DataReader0("invoiceno")
                End If

                ' The column names and field names differ here, and also for name, type,
                ' printer_status, printer and internet. Searching for the column name alone will
                ' not find the field.
                If IsDBNull(DataReader0("companyname")) Then
                    varCompanyName = Nothing
                Else
                    varCompanyName = DataReader0("companyname")
                End If
                If IsDBNull(DataReader0("companyaddress")) Then
                    companyaddress = Nothing
                Else
                    companyaddress = DataReader0("companyaddress")
                End If

                If IsDBNull(DataReader0("clientname")) Then
                    clientname = Nothing
                Else
                    clientname = DataReader0("clientname")
                End If
                If IsDBNull(DataReader0("clientaddress")) Then
                    clientaddress = Nothing
                Else
                    clientaddress = DataReader0("clientaddress")
                End If

                If IsDBNull(DataReader0("unittotal")) Then
                    unittotal = Nothing
                Else
                    unittotal = DataReader0("unittotal")
                End If

                If IsDBNull(DataReader0("vat")) Then
                    vat = Nothing
                Else
                    vat = DataReader0("vat")
                End If

                If IsDBNull(DataReader0("name")) Then
                    ' The column name is stored in Namex, not in a field called name.
                    Namex = Nothing
                Else
                    Namex = DataReader0("name")
                End If

                If IsDBNull(DataReader0("type")) Then
                    ' The brackets let the keyword Type be used as a field name.
                    [Type] = Nothing
                Else
                    [Type] = DataReader0("type")
                End If
                If IsDBNull(DataReader0("picture")) Then
                    picture = Nothing
                Else
                    picture = DataReader0("picture")
                End If
                If IsDBNull(DataReader0("othernote")) Then
                    othernote = Nothing
                Else
                    othernote = DataReader0("othernote")
                End If
                If IsDBNull(DataReader0("tin")) Then
                    tin = Nothing
                Else
                    tin = DataReader0("tin")
                End If
                If IsDBNull(DataReader0("bankinfo")) Then
                    bankinfo = Nothing
                Else
                    bankinfo = DataReader0("bankinfo")
                End If
                If IsDBNull(DataReader0("type2")) Then
                    type2 = Nothing
                Else
                    type2 = DataReader0("type2")
                End If
                If IsDBNull(DataReader0("ddate")) Then
                    ddate = Nothing
                Else
                    ddate = DataReader0("ddate")
                End If
                If IsDBNull(DataReader0("description2")) Then
                    description2 = Nothing
                Else
                    description2 = DataReader0("description2")
                End If
                If IsDBNull(DataReader0("sales_expenses")) Then
                    sales_expenses = Nothing
                Else
                    sales_expenses = DataReader0("sales_expenses")
                End If
                If IsDBNull(DataReader0("expenseid")) Then
                    expenseid = Nothing
                Else
                    expenseid = DataReader0("expenseid")
                End If
                If IsDBNull(DataReader0("expense_amount")) Then
                    expense_amount = Nothing
                Else
                    expense_amount = DataReader0("expense_amount")
                End If
                If IsDBNull(DataReader0("total_qty")) Then
                    total_qty = Nothing
                Else
                    total_qty = DataReader0("total_qty")
                End If
                If IsDBNull(DataReader0("totalpayable")) Then
                    totalpayable = Nothing
                Else
                    totalpayable = DataReader0("totalpayable")
                End If
                If IsDBNull(DataReader0("totalpaid")) Then
                    totalpaid = Nothing
                Else
                    totalpaid = DataReader0("totalpaid")
                End If
                If IsDBNull(DataReader0("balance")) Then
                    balance = Nothing
                Else
                    balance = DataReader0("balance")
                End If

                If IsDBNull(DataReader0("expiry_date")) Then
                    expiry_date = Nothing
                Else
                    expiry_date = DataReader0("expiry_date")
                End If

                If IsDBNull(DataReader0("note")) Then
                    note = Nothing
                Else
                    note = DataReader0("note")
                End If
                If IsDBNull(DataReader0("start_date")) Then
                    start_date = Nothing
                Else
                    start_date = DataReader0("start_date")
                End If
                If IsDBNull(DataReader0("client_name")) Then
                    client_name = Nothing
                Else
                    client_name = DataReader0("client_name")
                End If
                If IsDBNull(DataReader0("time_in")) Then
                    time_in = Nothing
                Else
                    time_in = DataReader0("time_in")
                End If
                If IsDBNull(DataReader0("time_out")) Then
                    time_out = Nothing
                Else
                    time_out = DataReader0("time_out")
                End If
                If IsDBNull(DataReader0("time_out_date")) Then
                    time_out_date = Nothing
                Else
                    time_out_date = DataReader0("time_out_date")
                End If
                If IsDBNull(DataReader0("end_sales")) Then
                    end_sales = Nothing
                Else
                    end_sales = DataReader0("end_sales")
                End If
                If IsDBNull(DataReader0("printer_status")) Then
                    ' printer_status and printer are copied like every other column. This method
                    ' makes no printing decision from them itself.
                    varprinter_status = Nothing
                Else
                    varprinter_status = DataReader0("printer_status")
                End If
                If IsDBNull(DataReader0("printer")) Then
                    varprinter = Nothing
                Else
                    varprinter = DataReader0("printer")
                End If
                ' This is the column the query tested against ucn. After the follow-up runs, it
                ' still holds the word list as it was before that call.
                If IsDBNull(DataReader0("internet")) Then
                    varinternet = Nothing
                Else
                    varinternet = DataReader0("internet")
                End If

                ' Every field above is set before this call, so the follow-up sees the whole row.
                ' A row with NULL columns leaves those fields as Nothing, not as their earlier
                ' values. An exception thrown inside it is caught by the Catch below.
                update_inventory_qty_and_insert_sales_print()

            End If

        Catch ex As Exception
            ' Errors go only to the console and are not rethrown. The worker's RunWorkerCompleted
            ' therefore sees no error, and nothing tells the user the row failed.
            Console.WriteLine("An error occurred: " & ex.Message)
        Finally
            ' Closes the connection and its reader whether the row went through or threw.
            If conn IsNot Nothing Then conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves two workers. The order matters: downloadsales_main runs first, and if it
    ''' throws, the shared Try skips downloadsales_main_print for that run. The empty Catch means
    ''' e.Error is Nothing even after a failure.
    ''' </summary>
    Private Sub download_sales_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles download_sales.DoWork, first_download_sales_bw.DoWork
        Try
            ' This sets the same process-wide flag again before downloadsales_main, which runs
            ' ahead of the method that also sets it.
            Control.CheckForIllegalCrossThreadCalls = False

            downloadsales_main()
            downloadsales_main_print()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only the completion of download_sales chains onward here. first_download_sales_bw runs the
    ''' same work, but its completion is not handled by this method.
    ''' </summary>
    Private Sub download_sales_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles download_sales.RunWorkerCompleted
        Try
            ' RunWorkerAsync on a worker that is still busy throws InvalidOperationException. The
            ' IsBusy check skips the start instead, so no second run gets queued.
            If download_new_stock.IsBusy <> True Then
                download_new_stock.RunWorkerAsync()
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' The panel (and the panels holding it) is shown on every click. It is hidden again only if
    ''' master_password already holds the expected text at that moment.
    ''' </summary>
    Private Sub ToolStripLabel3_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripLabel3.Click
        Try
            ' set_file and Panel12 stay visible after this handler, whatever the password check
            ' gives. Only password_panel is switched back off.
            set_file.Visible = True
            Panel12.Visible = True
            password_panel.Visible = True
            ' The typed text is compared with the stored setting using plain, case-sensitive
            ' string equality. A wrong value just leaves password_panel showing, with no message.
            If master_password.Text = setting("advanced_settings_password") Then
                password_panel.Visible = False
            Else

            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ToolStripLabel2_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripLabel2.Click
        Try
            ' The colour and text change before the worker starts. This method never restores
            ' them, including when RunWorkerAsync fails.
            ToolStripLabel2.BackColor = Color.Green
            ToolStripLabel2.Text = "Clearing please wait...."
            ' If refresh_saleslist is already running, this throws InvalidOperationException. The
            ' empty Catch swallows it, so a second click while clearing just leaves the label
            ' green.
            refresh_saleslist.RunWorkerAsync()
        Catch ex As Exception

        End Try
    End Sub
End Class
