' Fetches one invoice row from an online database for the current company and copies its columns
' into the form's shared fields. It then looks up the matching account-chart row in a second,
' local database and hands off to update_inventory_qty_and_insert_sales. The online row is one
' whose internet column does not yet hold the code typed in ucn, or whose internet column is NULL.
' The fields, totalqtyy and connection_lookup are all set before that call, so the routine it
' calls can read them. The online connection is closed in the Finally block. The local one is
' closed only after the hand-off returns normally.
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Takes no arguments and returns nothing. Its inputs are varcompanyxid2 and ucn.Text, and its
    ''' outputs are the form-level fields it assigns plus whatever the called routine does. Calling
    ''' it with no matching online row changes no field and makes no local lookup.
    ''' </summary>
    Sub downloadsales_main()
        ' Any failure, such as a connection error, a missing column or a bad conversion, falls
        ' into the Catch, which writes it to the console, and the record is left for a later call.
        Dim connection2 As SqlConnection = Nothing
        Try
            ' Turns off the Windows Forms check that throws when a control is used from a thread
            ' other than the one that created it. With the check off, reading ucn.Text raises no
            ' cross-thread error, whatever thread runs this method.
            Control.CheckForIllegalCrossThreadCalls = False
            ' The connection string comes from connection_setting for the given key. It is opened
            ' before any command is built, and the Finally block closes it.
            connection2 = New SqlConnection(connection_setting("SQL5109.site4now.net/YOUR_DATABASE"))
            connection2.Open()
            Dim download_option As SqlCommand
            Dim downloadreader As SqlDataReader

            ' Select * brings every column, and each name read below must exist in the result, or
            ' the lookup throws. Worked trace: with ucn.Text = "B", a row whose internet is "A B"
            ' becomes " A B ". That value is LIKE "% B %", so NOT LIKE is false and the row is
            ' skipped. A row holding "A C" is returned. With no ORDER BY, the server decides which
            ' matching row comes first.
            download_option = New SqlCommand("Select * from arcadia_acct_invoice3 where companyxid = @companyxid and  ((' ' + internet + ' ' NOT LIKE @internet AND @ucn <> '') OR internet IS NULL)", connection2)
            ' A varcompanyxid2 of Nothing is sent as an empty string. Only rows whose companyxid
            ' is exactly that empty value can then match.
            download_option.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            ' The code is matched as one of the space-separated words of the column, so a code
            ' of T1 does not match a value holding T12. An empty ucn.Text counts as present in
            ' every non-null value, so only NULL rows come back. Any % or _ typed into ucn acts as a wildcard.
            download_option.Parameters.AddWithValue("@internet", "% " & ucn.Text & " %")
            ' The raw code is passed on its own so the SQL can test it for emptiness, separately
            ' from the padded LIKE pattern.
            download_option.Parameters.AddWithValue("@ucn", ucn.Text)

            ' The reader stays open on connection2 until that connection is closed in the Finally
            ' block.
            downloadreader = download_option.ExecuteReader
            ' Only the first matching row is read. Any other rows that meet the filter are
            ' untouched on this call.
            If downloadreader.Read Then

                ' A NULL column sets its form field to Nothing, so no field keeps what an earlier
                ' record set.
                If IsDBNull(downloadreader("sn")) Then
                    ' The column sn lands in the field sn2, not in a field named sn.
                    sn2 = Nothing
                Else
                    sn2 = downloadreader("sn")
                End If

                ' A row can only be returned when its companyxid equals the parameter, which is
                ' never NULL. So in a returned row this column is never NULL and the empty branch
                ' is not taken.
                If IsDBNull(downloadreader("companyxid")) Then
                Else
                    ' This is the one column whose NULL would leave its field as it was rather
                    ' than setting it to Nothing.
                    varcompanyxid2 = downloadreader("companyxid")
                End If

                ' From here on, each column is copied into the form field of the same name. The
                ' exceptions are called out where the names differ.
                If IsDBNull(downloadreader("companyx")) Then
                    companyx = Nothing
                Else
                    companyx = downloadreader("companyx")
                End If

                If IsDBNull(downloadreader("companyxgroup")) Then
                    companyxgroup = Nothing
                Else
                    companyxgroup = downloadreader("companyxgroup")
                End If

                If IsDBNull(downloadreader("expensenumber")) Then
                    expensenumber = Nothing
                Else
                    expensenumber = downloadreader("expensenumber")
                End If

                If IsDBNull(downloadreader("inventory")) Then
                    inventory = Nothing
                Else
                    inventory = downloadreader("inventory")
                End If

                If IsDBNull(downloadreader("forload")) Then
                    forload = Nothing
                Else
                    forload = downloadreader("forload")
                End If

                ' mainsn2 and mainsn are two separate columns with separate fields. Each gets its
                ' own NULL check.
                If IsDBNull(downloadreader("mainsn2")) Then
                    mainsn2 = Nothing
                Else
                    mainsn2 = downloadreader("mainsn2")
                End If

                If IsDBNull(downloadreader("mainsn")) Then
                    mainsn = Nothing
                Else
                    mainsn = downloadreader("mainsn")
                End If

                If IsDBNull(downloadreader("withholding")) Then
                    withholding = Nothing
                Else
                    withholding = downloadreader("withholding")
                End If

                If IsDBNull(downloadreader("contactperson")) Then
                    contactperson = Nothing
                Else
                    contactperson = downloadreader("contactperson")
                End If

                If IsDBNull(downloadreader("picturecode")) Then
                    picturecode = Nothing
                Else
                    picturecode = downloadreader("picturecode")
                End If

                If IsDBNull(downloadreader("otherinvoicenumber")) Then
                    otherinvoicenumber = Nothing
                Else
                    otherinvoicenumber = downloadreader("otherinvoicenumber")
                End If

                If IsDBNull(downloadreader("incomedescription")) Then
                    incomedescription = Nothing
                Else
                    incomedescription = downloadreader("incomedescription")
                End If

                ' dmonth and dyear are copied as stored, with no check on their range.
                If IsDBNull(downloadreader("dmonth")) Then
                    dmonth = Nothing
                Else
                    dmonth = downloadreader("dmonth")
                End If

                If IsDBNull(downloadreader("dyear")) Then
                    dyear = Nothing
                Else
                    dyear = downloadreader("dyear")
                End If

                If IsDBNull(downloadreader("incomeaccount")) Then
                    incomeaccount = Nothing
                Else
                    incomeaccount = downloadreader("incomeaccount")
                End If

                If IsDBNull(downloadreader("account_type")) Then
                    account_type = Nothing
                Else
                    account_type = downloadreader("account_type")
                End If

                If IsDBNull(downloadreader("account_description")) Then
                    account_description = Nothing
                Else
                    account_description = downloadreader("account_description")
                End If

                If IsDBNull(downloadreader("account_no")) Then
                    account_no = Nothing
                Else
                    account_no = downloadreader("account_no")
                End If

                If IsDBNull(downloadreader("status")) Then
                    status = Nothing
                Else
                    status = downloadreader("status")
                End If

                If IsDBNull(downloadreader("last_item")) Then
                    last_item = Nothing
                Else
                    last_item = downloadreader("last_item")
                End If

                If IsDBNull(downloadreader("last_title")) Then
                    last_title = Nothing
                Else
                    last_title = downloadreader("last_title")
                End If

                If IsDBNull(downloadreader("last_dgroup")) Then
                    last_dgroup = Nothing
                Else
                    last_dgroup = downloadreader("last_dgroup")
                End If

                If IsDBNull(downloadreader("clientcode")) Then
                    clientcode = Nothing
                Else
                    clientcode = downloadreader("clientcode")
                End If

                If IsDBNull(downloadreader("expatriates")) Then
                    expatriates = Nothing
                Else
                    expatriates = downloadreader("expatriates")
                End If

                If IsDBNull(downloadreader("nationality")) Then
                    nationality = Nothing
                Else
                    nationality = downloadreader("nationality")
                End If

                If IsDBNull(downloadreader("subfileno")) Then
                    subfileno = Nothing
                Else
                    subfileno = downloadreader("subfileno")
                End If

                If IsDBNull(downloadreader("users")) Then
                    users = Nothing
                Else
                    users = downloadreader("users")
                End If

                If IsDBNull(downloadreader("title")) Then
                    title = Nothing
                Else
                    title = downloadreader("title")
                End If

                If IsDBNull(downloadreader("dgroup")) Then
                    dgroup = Nothing
                Else
                    dgroup = downloadreader("dgroup")
                End If

                ' item is the only column whose NULL becomes an empty string instead of Nothing.
                ' Code that tests item with Is Nothing will therefore see a non-null value for a
                ' NULL column.
                If IsDBNull(downloadreader("item")) Then
                    item = ""
                Else
                    item = downloadreader("item")
                End If

                If IsDBNull(downloadreader("unitqty")) Then
                    unitqty = Nothing
                Else
                    unitqty = downloadreader("unitqty")
                End If

                If IsDBNull(downloadreader("description")) Then
                    description = Nothing
                Else
                    description = downloadreader("description")
                End If

                ' unitprice, tax, amount and the totals below are copied as stored. Nothing here
                ' recomputes one from another, so the fields hold whatever the online row holds,
                ' even if the values disagree.
                If IsDBNull(downloadreader("unitprice")) Then
                    unitprice = Nothing
                Else
                    unitprice = downloadreader("unitprice")
                End If

                If IsDBNull(downloadreader("tax")) Then
                    tax = Nothing
                Else
                    tax = downloadreader("tax")
                End If
                If IsDBNull(downloadreader("incometype")) Then
                    incometype = Nothing
                Else
                    incometype = downloadreader("incometype")
                End If

                If IsDBNull(downloadreader("groupname")) Then
                    groupname = Nothing
                Else
                    groupname = downloadreader("groupname")
                End If

                If IsDBNull(downloadreader("amount")) Then
                    amount = Nothing
                Else
                    amount = downloadreader("amount")
                End If

                If IsDBNull(downloadreader("officer")) Then
                    officer = Nothing
                Else
                    officer = downloadreader("officer")
                End If

                If IsDBNull(downloadreader("subtotal")) Then
                    subtotal = Nothing
                Else
                    subtotal = downloadreader("subtotal")
                End If

                If IsDBNull(downloadreader("totalvat")) Then
                    totalvat = Nothing
                Else
                    totalvat = downloadreader("totalvat")
                End If

                If IsDBNull(downloadreader("amountinwords")) Then
                    amountinwords = Nothing
                Else
                    amountinwords = downloadreader("amountinwords")
                End If

                If IsDBNull(downloadreader("invoicenote")) Then
                    invoicenote = Nothing
                Else
                    invoicenote = downloadreader("invoicenote")
                End If

                If IsDBNull(downloadreader("previousbalance")) Then
                    previousbalance = Nothing
                Else
                    previousbalance = downloadreader("previousbalance")
                End If

                If IsDBNull(downloadreader("invoiceno")) Then
                    invoiceno = Nothing
                Else
                    invoiceno = downloadreader("invoiceno")
                End If
                ' The column companyname is stored in varCompanyName.
                If IsDBNull(downloadreader("companyname")) Then
                    varCompanyName = Nothing
                Else
                    varCompanyName = downloadreader("companyname")
                End If
                If IsDBNull(downloadreader("companyaddress")) Then
                    companyaddress = Nothing
                Else
                    companyaddress = downloadreader("companyaddress")
                End If
                If IsDBNull(downloadreader("clientname")) Then
                    clientname = Nothing
                Else
                    clientname = downloadreader("clientname")
                End If
                If IsDBNull(downloadreader("clientaddress")) Then
                    clientaddress = Nothing
                Else
                    clientaddress = downloadreader("clientaddress")
                End If
                If IsDBNull(downloadreader("unittotal")) Then
                    unittotal = Nothing
                Else
                    unittotal = downloadreader("unittotal")
                End If

                If IsDBNull(downloadreader("vat")) Then
                    vat = Nothing
                Else
                    vat = downloadreader("vat")
                End If

                ' The column name is stored in Namex.
                If IsDBNull(downloadreader("name")) Then
                    Namex = Nothing
                Else
                    Namex = downloadreader("name")
                End If

                ' The column type is stored in the form field Type.
                If IsDBNull(downloadreader("type")) Then
                    Type = Nothing
                Else
                    Type = downloadreader("type")
                End If

                If IsDBNull(downloadreader("picture")) Then
                    picture = Nothing
                Else
                    picture = downloadreader("picture")
                End If

                If IsDBNull(downloadreader("othernote")) Then
                    othernote = Nothing
                Else
                    othernote = downloadreader("othernote")
                End If

                If IsDBNull(downloadreader("tin")) Then
                    tin = Nothing
                Else
                    tin = downloadreader("tin")
                End If
                If IsDBNull(downloadreader("bankinfo")) Then
                    bankinfo = Nothing
                Else
                    bankinfo = downloadreader("bankinfo")
                End If
                If IsDBNull(downloadreader("type2")) Then
                    type2 = Nothing
                Else
                    type2 = downloadreader("type2")
                End If
                ' ddate, expiry_date, start_date and time_out_date are assigned directly from the
                ' reader. They take whatever value the driver returns for each column's SQL type.
                If IsDBNull(downloadreader("ddate")) Then
                    ddate = Nothing
                Else
                    ddate = downloadreader("ddate")
                End If

                ' description2 is copied here before the local lookup, because the lookup's key is
                ' built from it.
                If IsDBNull(downloadreader("description2")) Then
                    description2 = Nothing
                Else
                    description2 = downloadreader("description2")
                End If

                If IsDBNull(downloadreader("sales_expenses")) Then
                    sales_expenses = Nothing
                Else
                    sales_expenses = downloadreader("sales_expenses")
                End If

                If IsDBNull(downloadreader("expenseid")) Then
                    expenseid = Nothing
                Else
                    expenseid = downloadreader("expenseid")
                End If

                If IsDBNull(downloadreader("expense_amount")) Then
                    expense_amount = Nothing
                Else
                    expense_amount = downloadreader("expense_amount")
                End If

                If IsDBNull(downloadreader("total_qty")) Then
                    total_qty = Nothing
                Else
                    total_qty = downloadreader("total_qty")
                End If

                If IsDBNull(downloadreader("totalpayable")) Then
                    totalpayable = Nothing
                Else
                    totalpayable = downloadreader("totalpayable")
                End If

                If IsDBNull(downloadreader("totalpaid")) Then
                    totalpaid = Nothing
                Else
                    totalpaid = downloadreader("totalpaid")
                End If

                If IsDBNull(downloadreader("balance")) Then
                    balance = Nothing
                Else
                    balance = downloadreader("balance")
                End If

                If IsDBNull(downloadreader("expiry_date")) Then
                    expiry_date = Nothing
                Else
                    expiry_date = downloadreader("expiry_date")
                End If

                If IsDBNull(downloadreader("note")) Then
                    note = Nothing
                Else
                    note = downloadreader("note")
                End If

                If IsDBNull(downloadreader("start_date")) Then
                    start_date = Nothing
                Else
                    start_date = downloadreader("start_date")
                End If

                If IsDBNull(downloadreader("client_name")) Then
                    client_name = Nothing
                Else
                    client_name = downloadreader("client_name")
                End If

                If IsDBNull(downloadreader("time_in")) Then
                    time_in = Nothing
                Else
                    time_in = downloadreader("time_in")
                End If

                If IsDBNull(downloadreader("time_out")) Then
                    time_out = Nothing
                Else
                    time_out = downloadreader("time_out")
                End If

                If IsDBNull(downloadreader("time_out_date")) Then
                    time_out_date = Nothing
                Else
                    time_out_date = downloadreader("time_out_date")
                End If

                If IsDBNull(downloadreader("end_sales")) Then
                    end_sales = Nothing
                Else
                    end_sales = downloadreader("end_sales")
                End If

                ' The columns printer_status and printer are stored in varprinter_status and
                ' varprinter.
                If IsDBNull(downloadreader("printer_status")) Then
                    varprinter_status = Nothing
                Else
                    varprinter_status = downloadreader("printer_status")
                End If

                If IsDBNull(downloadreader("printer")) Then
                    varprinter = Nothing
                Else
                    varprinter = downloadreader("printer")
                End If

                ' The column internet is stored in varinternet. It is the same column the query
                ' filtered on, so it holds whatever codes the row carried when it was read.
                If IsDBNull(downloadreader("internet")) Then
                    varinternet = Nothing
                Else
                    varinternet = downloadreader("internet")
                End If

                ' The local connection string comes from Class1.strconnection. It is opened only
                ' after a row was found, so a run with no online row never touches the local
                ' database. connection_lookup is a form-level field, not a local, and it is still
                ' open while update_inventory_qty_and_insert_sales runs.
                connection_lookup = New SqlConnection(Class1.strconnection)
                connection_lookup.Open()
                ' The online record's description2 is the key into the local account chart,
                ' together with the company. A NULL description2 is sent as an empty string.
                strquery_lookup = "select * from payroll_accountchart_accountid where companyxid = @companyxid and description2 = @description2"
                ' recordinsert_lookup and searchrecord_lookup are also form-level fields, so they
                ' can be read after this method hands off.
                recordinsert_lookup = New SqlCommand(strquery_lookup, connection_lookup)
                recordinsert_lookup.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                recordinsert_lookup.Parameters.AddWithValue("@description2", If(description2, ""))
                ' The reader is left open and positioned on its row while the called routine runs,
                ' because the connection is closed only after that call.
                searchrecord_lookup = recordinsert_lookup.ExecuteReader
                recordinsert_lookup.CommandTimeout = 0

                ' If no local account-chart row matches the company and description2, no hand-off
                ' takes place. The online row has been read into the fields, but nothing further
                ' is done with it on this call.
                If searchrecord_lookup.Read = True Then

                    ' A NULL inventory_qty counts as zero. For example, a NULL column gives
                    ' totalqtyy = 0, and a value of 12.5 gives 12.5.
                    If IsDBNull(searchrecord_lookup("inventory_qty")) Then
                        totalqtyy = 0
                    Else
                        ' CDec throws on text that is not a number, and that error ends the run in
                        ' the Catch.
                        totalqtyy = CDec(searchrecord_lookup("inventory_qty"))
                    End If
                    ' All fields copied above, together with totalqtyy, are set by this point.
                    ' Both connections are open, and the lookup reader is still open on
                    ' connection_lookup. Any exception thrown inside this call also ends in the
                    ' Catch below.
                    Call update_inventory_qty_and_insert_sales()
                End If

                ' Closing the connection also closes searchrecord_lookup.
                connection_lookup.Close()
            End If

        Catch ds As Exception
            ' Only the message text is written, so the failing step and stack trace are not shown.
            ' Nothing is reported to the user, and the method returns normally after the Finally
            ' block runs.
            Console.WriteLine("An error occurred: " & ds.Message)
        Finally
            ' Closes the online connection and its reader whether the record went through or threw.
            If connection2 IsNot Nothing Then connection2.Close()
        End Try

    End Sub
End Class
