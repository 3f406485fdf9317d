' Background workers and database routines that move stock and price data between the local SQL
' Server database and an online one. Worker completion handlers chain the runs: Upload_sales
' starts upload_new_stock, which starts upload_inventory_summary, and download_new_stock starts
' download_inventory, each only if the next worker is idle. The routines take their input from
' form fields such as varcompanyxid2, description2x and the other x-suffixed values, so the caller
' must fill these before a call. Upload_ecommerce restarts itself after each run while
' Check_Ecommerce is ticked. Every worker handler catches exceptions and drops them, so a failed
' step ends quietly.
Imports System.Net.Mail
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports System.ComponentModel
Imports CrystalDecisions.Shared
Imports System.IO.Ports
Imports System.Media
Imports System.Drawing.Printing
Imports System.Data.OleDb

Partial Public Class Form1
    Inherits System.Windows.Forms.Form
#Region "declaration"
#End Region

    ''' <summary>
    ''' Adds the queued quantity to stock, writes a local stock line already flagged 'done', then
    ''' tags the row sn2x in the online database. The two local steps share one transaction, so a
    ''' failed insert leaves the stock as it was; the online tag follows them. The Catch writes the
    ''' error to the console.
    ''' </summary>
    Public Sub update_inventory_qty_and_insert_stock()
        Dim cn2 As New SqlConnection(strconnection)
        Try
            cn2.Open()
            ' Both local commands are created with this transaction. SqlClient refuses to run a
            ' command without it on a connection that has a pending local transaction.
            Dim stock As SqlTransaction = cn2.BeginTransaction()
            ' An empty unitqtyx skips the stock update, but the stock line below is still
            ' inserted.
            If unitqtyx = "" Then

            Else
                ' CDec throws on text that is not a number. Control then jumps to the Catch before
                ' Commit, so no local change is kept.
                Dim unitqty3 As Decimal = CDec(unitqtyx)
                ' The new total comes from the totalqtyy field, not from the row. Example:
                ' totalqtyy 10 and unitqtyx "5" give 15, which is stored as the text "15".
                Dim fieldvalue13 As Decimal = totalqtyy + unitqty3
                ' Every row with this companyxid and description2 gets the same new total.
                Dim updateinventoryqty As String = "update payroll_accountchart_accountid set inventory_qty =@inventory_qty where companyxid =@companyxid and description2 =@description2"
                Dim updateinventoryqty1 As New SqlCommand(updateinventoryqty, cn2, stock)
                updateinventoryqty1.Parameters.AddWithValue("@inventory_qty", CStr(fieldvalue13))
                updateinventoryqty1.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                updateinventoryqty1.Parameters.AddWithValue("@description2", If(description2x, ""))
                updateinventoryqty1.ExecuteNonQuery()
                updateinventoryqty1.CommandTimeout = 0

            End If
            ' The internet column gets the literal 'done' rather than a parameter. The order of
            ' the values list must match the column list one for one.
            Dim strsql2 As String = "insert into arcadia_acct_invoice3_stock (companyx,companyxid,companyxgroup,costing,expensenumber,inventory,forload,mainsn2,mainsn,withholding,contactperson,picturecode,otherinvoicenumber,incomedescription,dmonth,dyear,incomeaccount,account_type,account_description,account_no,status,last_item,last_title,last_dgroup,clientcode,expatriates,nationality,subfileno,users,title,dgroup,item,unitqty,description,unitprice,tax,incometype,groupname,amount,officer,subtotal,totalvat,amountinwords,invoicenote,previousbalance,invoiceno,CompanyName,companyaddress,clientname,clientaddress,unittotal,vat,Name,Type,picture,othernote,tin,bankinfo,type2,ddate,description2,expense_number,expense_amount,total_qty,expiry_date,expiry,totalpayable,totalpaid,balance,barcode,internet)" & "values (@companyx,@companyxid,@companyxgroup,@costing,@expensenumber,@inventory,@forload,@mainsn2,@mainsn,@withholding,@contactperson,@picturecode,@otherinvoicenumber,@incomedescription,@dmonth,@dyear,@incomeaccount,@account_type,@account_description,@account_no,@status,@last_item,@last_title,@last_dgroup,@clientcode,@expatriates,@nationality,@subfileno,@users,@title,@dgroup,@item,@unitqty,@description,@unitprice,@tax,@incometype,@groupname,@amount,@officer,@subtotal,@totalvat,@amountinwords,@invoicenote,@previousbalance,@invoiceno,@CompanyName,@companyaddress,@clientname,@clientaddress,@unittotal,@vat,@Name,@Type,@picture,@othernote,@tin,@bankinfo,@type2,@ddate,@description2,@expense_number,@expense_amount,@total_qty,@expiry_date,@expiry,@totalpayable,@totalpaid,@balance,@barcode,'done')"
            Dim cm2 As New SqlCommand(strsql2, cn2, stock)
            ' If(x, "") turns a Nothing field into an empty string. This matters because SqlClient
            ' treats a parameter whose value is null as not supplied and fails the command.
            cm2.Parameters.AddWithValue("@companyx", If(companyx, ""))
            cm2.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            cm2.Parameters.AddWithValue("@companyxgroup", If(companyxgroup, ""))
            ' Concatenating with "" also maps Nothing to an empty string, and it turns a
            ' non-string costingx into text.
            cm2.Parameters.AddWithValue("@costing", "" & costingx)
            cm2.Parameters.AddWithValue("@expensenumber", If(expensenumberx, ""))
            cm2.Parameters.AddWithValue("@inventory", If(inventoryx, ""))
            cm2.Parameters.AddWithValue("@forload", If(forloadx, ""))
            cm2.Parameters.AddWithValue("@mainsn2", If(mainsn2x, ""))
            cm2.Parameters.AddWithValue("@mainsn", If(mainsnx, ""))
            cm2.Parameters.AddWithValue("@withholding", If(withholdingx, ""))
            cm2.Parameters.AddWithValue("@contactperson", If(contactpersonx, ""))
            cm2.Parameters.AddWithValue("@picturecode", If(picturecodex, ""))
            cm2.Parameters.AddWithValue("@otherinvoicenumber", If(otherinvoicenumberx, ""))
            cm2.Parameters.AddWithValue("@incomedescription", If(incomedescriptionx, ""))
            cm2.Parameters.AddWithValue("@dmonth", If(dmonthx, ""))
            cm2.Parameters.AddWithValue("@dyear", If(dyearx, ""))
            cm2.Parameters.AddWithValue("@incomeaccount", If(incomeaccountx, ""))
            cm2.Parameters.AddWithValue("@account_type", If(account_typex, ""))
            cm2.Parameters.AddWithValue("@account_description", If(account_descriptionx, ""))
            cm2.Parameters.AddWithValue("@account_no", If(account_nox, ""))
            cm2.Parameters.AddWithValue("@status", If(statusx, ""))
            cm2.Parameters.AddWithValue("@last_item", If(last_itemx, ""))
            cm2.Parameters.AddWithValue("@last_title", If(last_titlex, ""))
            cm2.Parameters.AddWithValue("@last_dgroup", If(last_dgroupx, ""))
            cm2.Parameters.AddWithValue("@clientcode", If(clientcodex, ""))
            cm2.Parameters.AddWithValue("@expatriates", If(expatriatesx, ""))
            cm2.Parameters.AddWithValue("@nationality", If(nationalityx, ""))
            cm2.Parameters.AddWithValue("@subfileno", If(subfilenox, ""))
            cm2.Parameters.AddWithValue("@users", If(usersx, ""))
            cm2.Parameters.AddWithValue("@title", If(titlex, ""))
            cm2.Parameters.AddWithValue("@dgroup", If(dgroupx, ""))
            cm2.Parameters.AddWithValue("@item", If(itemx, ""))
            cm2.Parameters.AddWithValue("@unitqty", If(unitqtyx, ""))
            cm2.Parameters.AddWithValue("@description", If(descriptionx, ""))
            cm2.Parameters.AddWithValue("@unitprice", If(unitpricex, ""))
            cm2.Parameters.AddWithValue("@tax", If(taxx, ""))
            cm2.Parameters.AddWithValue("@incometype", If(incometypex, ""))
            cm2.Parameters.AddWithValue("@groupname", If(groupnamex, ""))
            cm2.Parameters.AddWithValue("@amount", If(amountx, ""))
            cm2.Parameters.AddWithValue("@officer", If(officerx, ""))
            cm2.Parameters.AddWithValue("@subtotal", If(subtotalx, ""))
            cm2.Parameters.AddWithValue("@totalvat", If(totalvatx, ""))
            cm2.Parameters.AddWithValue("@amountinwords", If(amountinwordsx, ""))
            cm2.Parameters.AddWithValue("@invoicenote", If(invoicenotex, ""))
            cm2.Parameters.AddWithValue("@previousbalance", If(previousbalancex, ""))
            cm2.Parameters.AddWithValue("@invoiceno", If(invoicenox, ""))
            cm2.Parameters.AddWithValue("@CompanyName", If(CompanyNamex, ""))
            cm2.Parameters.AddWithValue("@companyaddress", If(companyaddressx, ""))
            cm2.Parameters.AddWithValue("@clientname", If(clientnamex, ""))
            cm2.Parameters.AddWithValue("@clientaddress", If(clientaddressx, ""))
            cm2.Parameters.AddWithValue("@unittotal", If(unittotalx, ""))
            cm2.Parameters.AddWithValue("@vat", If(vatx, ""))
            cm2.Parameters.AddWithValue("@Name", If(Namex, ""))
            cm2.Parameters.AddWithValue("@Type", If(Typex, ""))
            cm2.Parameters.AddWithValue("@picture", If(picturex, ""))
            cm2.Parameters.AddWithValue("@othernote", If(othernotex, ""))
            cm2.Parameters.AddWithValue("@tin", If(tinx, ""))
            cm2.Parameters.AddWithValue("@bankinfo", If(bankinfox, ""))
            cm2.Parameters.AddWithValue("@type2", If(type2x, ""))
            cm2.Parameters.AddWithValue("@ddate", If(ddatex, ""))
            cm2.Parameters.AddWithValue("@description2", If(description2x, ""))
            cm2.Parameters.AddWithValue("@expense_number", If(expense_numberx, ""))
            cm2.Parameters.AddWithValue("@expense_amount", If(expense_amountx, ""))
            cm2.Parameters.AddWithValue("@total_qty", If(total_qtyx, ""))
            cm2.Parameters.AddWithValue("@expiry_date", If(expiry_datex, ""))
            cm2.Parameters.AddWithValue("@expiry", If(expiryx, ""))
            cm2.Parameters.AddWithValue("@totalpayable", If(totalpayablex, ""))
            cm2.Parameters.AddWithValue("@totalpaid", If(totalpaidx, ""))
            cm2.Parameters.AddWithValue("@balance", If(balancex, ""))
            cm2.Parameters.AddWithValue("@barcode", If(barcodex, ""))
            ' The insert runs through ExecuteReader, and the reader is closed before Commit
            ' because the connection cannot commit while a reader is open on it.
            Dim dr As SqlDataReader = cm2.ExecuteReader
            cm2.CommandTimeout = 0
            dr.Close()
            ' After Commit the local update and insert stay, even if the online step below fails;
            ' the Catch then only logs the error.
            stock.Commit()
            cn2.Dispose()

            ' This is a separate connection without a transaction; connection_setting supplies its
            ' connection string from the given key.
            Dim cn4 As New SqlConnection(connection_setting("sql.example/online_db"))
            cn4.Open()
            Dim strsql4 As String = "update arcadia_acct_invoice3_stock set internet=@internet where sn =@sn "
            Dim cm4 As New SqlCommand(strsql4, cn4)
            ' The tag is varinternet and the ucn text joined by a space. The row is chosen by
            ' sn2x, so sn2x must hold the sn of the row in the online table.
            cm4.Parameters.AddWithValue("@internet", varinternet & " " & ucn.Text)
            cm4.Parameters.AddWithValue("@sn", If(sn2x, ""))
            cm4.ExecuteNonQuery()
            cm4.CommandTimeout = 0
            cn4.Dispose()
            cn4.Dispose()


        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        Finally
            ' Closing rolls back a transaction not committed, with the stock update in it.
            cn2.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Runs download_newstock_main on the worker thread. Setting CheckForIllegalCrossThreadCalls to
    ''' False stops the framework from throwing when that code touches controls from this thread.
    ''' </summary>
    Private Sub download_new_stock_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles download_new_stock.DoWork

        Try
            CheckForIllegalCrossThreadCalls = False
            download_newstock_main()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Starts download_inventory once the new-stock download ends. If download_inventory is already
    ''' busy, this request is dropped, not queued.
    ''' </summary>
    Private Sub download_new_stock_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles download_new_stock.RunWorkerCompleted
        Try
            Try
                If download_inventory.IsBusy Then
                Else
                    download_inventory.RunWorkerAsync()

                End If
            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs newstock on the worker thread; the completion handler then passes control to
    ''' upload_inventory_summary.
    ''' </summary>
    Private Sub upload_new_stock_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles upload_new_stock.DoWork
        Try
            CheckForIllegalCrossThreadCalls = False
            newstock()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' The IsBusy check is needed because RunWorkerAsync throws when the worker is already running.
    ''' </summary>
    Private Sub upload_new_stock_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles upload_new_stock.RunWorkerCompleted
        Try
            CheckForIllegalCrossThreadCalls = False
            If upload_inventory_summary.IsBusy Then
            Else
                upload_inventory_summary.RunWorkerAsync()

            End If

        Catch ex As Exception


        End Try

    End Sub

    ''' <summary>
    ''' Ticking autoid fills accountidx with a code built from code_accountchart; unticking only
    ''' clears the box.
    ''' </summary>
    Private Sub autoid_CheckedChanged(sender As Object, e As EventArgs) Handles autoid.CheckedChanged
        Try
            If Not (autoid.Checked) Then

                accountidx.Text = ""

            Else
                ' The box is already checked in this branch, so this assignment changes nothing
                ' and raises no second CheckedChanged.
                autoid.Checked = True
                accountidx.Text = ""
                Dim cn As New SqlConnection(strconnection)
                cn.Open()
                Dim strsql As String = "select * from code_accountchart where companyxid =@companyxid"
                Dim cm As New SqlCommand(strsql, cn)
                cm.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                Dim dr As SqlDataReader = cm.ExecuteReader()

                ' Each row overwrites the text, so the last row read decides the code. With no
                ' rows the box stays empty.
                While dr.Read()
                    Dim varnos As String
                    Try
                        ' dr("code") is an Object, and late binding adds numerically. Example: a
                        ' code of 123 gives 124 and the text "AC124".
                        varnos = dr("code") + 1
                    Catch ex As Exception

                    End Try
                    accountidx.Text = "AC" & varnos
                    ' Example: a stored code of 49999 gives "AC50000", which is replaced by
                    ' "AC60000".
                    If accountidx.Text = "AC50000" Then
                        accountidx.Text = "AC60000"

                    End If
                End While
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub GroupBox1_Enter(sender As Object, e As EventArgs) Handles GroupBox1.Enter

    End Sub

    ''' <summary>
    ''' This is the first link of the chain Upload_sales, then upload_new_stock, then
    ''' upload_inventory_summary. Each link starts the next only if the next is idle.
    ''' </summary>
    Private Sub Upload_sales_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Upload_sales.RunWorkerCompleted
        Try
            CheckForIllegalCrossThreadCalls = False
            If upload_new_stock.IsBusy Then
            Else
                upload_new_stock.RunWorkerAsync()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Serves both Upload_sales and first_upload_sales_bw, and builds the sales list before the
    ''' print list. Only the Upload_sales completion goes on to start upload_new_stock.
    ''' </summary>
    Private Sub Upload_sales_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles Upload_sales.DoWork, first_upload_sales_bw.DoWork
        Try
            CheckForIllegalCrossThreadCalls = False
            sales_list()
            sales_list_print()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' An unticked box ends the run before any upload, and the completion handler then stops the
    ''' loop.
    ''' </summary>
    Private Sub Upload_ecommerce_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Upload_ecommerce.DoWork
        If Check_Ecommerce.Checked = False Then Return
        Try
            CheckForIllegalCrossThreadCalls = False
            uploadfile()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Restarting from the completion handler forms a loop while the box is ticked; unticking it
    ''' stops the loop after the current run. IsBusy is already false here, so RunWorkerAsync can
    ''' start again.
    ''' </summary>
    Private Sub Upload_ecommerce_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Upload_ecommerce.RunWorkerCompleted
        If Check_Ecommerce.Checked = False Then Return
        Try
            Upload_ecommerce.RunWorkerAsync()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Runs refreshing_stock_list on the worker thread with the cross-thread check turned off.
    ''' </summary>
    Private Sub Refreshing_Stocklist_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles Refreshing_Stocklist.DoWork
        Try
            CheckForIllegalCrossThreadCalls = False
            refreshing_stock_list()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other handlers, this one does not set CheckForIllegalCrossThreadCalls. Because
    ''' that property is shared, it keeps whatever value an earlier handler set.
    ''' </summary>
    Private Sub refresh_saleslist_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles refresh_saleslist.DoWork
        Try
            refresh_sales_list()
        Catch ex As Exception

        End Try

    End Sub

    Public Sub insert_new_inventory_online()
        Try

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Goes through the local rows still marked 'update' until one has a row with the same
    ''' companyxid and description2 online: its price and cost are written there and the local row
    ''' is marked 'done'. A row with no online match stays 'update' for a later call, and the rows
    ''' after it are still handled.
    ''' </summary>
    Public Sub changeinventory_price_online()
        Try
            CheckForIllegalCrossThreadCalls = False
            Dim cn As New SqlConnection(strconnection)
            cn.Open()
            ' The local reader on cn stays open for the whole loop, and each row opens its own
            ' online and marking connections.
            Dim strsql As String = "select * from payroll_accountchart_accountid where companyxid =@companyxid and  internet ='update'"
            Dim cm As New SqlCommand(strsql, cn)
            cm.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            Dim dr As SqlDataReader = cm.ExecuteReader()
            While dr.Read
                ' A DBNull column clears the field, so no value of an earlier row is used.
                If IsDBNull(dr("sn")) Then
                    sn2 = Nothing
                Else
                    sn2 = dr("sn")

                End If
                If IsDBNull(dr("description2")) Then
                    description2 = Nothing
                Else
                    description2 = dr("description2")

                End If
                If IsDBNull(dr("price")) Then
                    price = Nothing
                Else
                    price = dr("price")

                End If
                If IsDBNull(dr("costprice")) Then
                    costprice = Nothing
                Else
                    costprice = dr("costprice")

                End If
                ' One online connection is opened per local row; it is disposed at the match or
                ' after the no-match check.
                Dim cn1 As New SqlConnection(connection_setting("sql.example/online_db"))
                cn1.Open()
                Dim strsql1 As String = "select * from payroll_accountchart_accountid where companyxid =@companyxid and description2 =@description2 "
                Dim cm1 As New SqlCommand(strsql1, cn1)
                cm1.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cm1.Parameters.AddWithValue("@description2", If(description2, ""))
                Dim dr1 As SqlDataReader = cm1.ExecuteReader()
                ' Only the existence of a matching row is tested. dr1 is closed first because the
                ' connection cannot run the update while that reader is open.
                If dr1.Read Then
                    dr1.Close()
                    ' The update changes every online row with this companyxid and description2,
                    ' not just one.
                    Dim price_online As New SqlCommand("update payroll_accountchart_accountid set price =@price, costprice =@costprice where companyxid =@companyxid and description2 =@description2", cn1)
                    price_online.Parameters.AddWithValue("@price", If(price, ""))
                    price_online.Parameters.AddWithValue("@costprice", If(costprice, ""))
                    price_online.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                    price_online.Parameters.AddWithValue("@description2", If(description2, ""))
                    price_online.ExecuteNonQuery()
                    cn1.Dispose()
                    Dim cn3 As New SqlConnection(strconnection)
                    cn3.Open()
                    ' The local row is marked on a new connection, because cn is still busy with
                    ' the open reader dr.
                    Dim sql_mark_done As String = "update payroll_accountchart_accountid set internet='done' where sn =@sn"
                    Dim cmd_mark_done As New SqlCommand(sql_mark_done, cn3)
                    ' This targets the row by the sn just read.
                    cmd_mark_done.Parameters.AddWithValue("@sn", If(sn2, ""))
                    cmd_mark_done.ExecuteNonQuery()
                    cmd_mark_done.CommandTimeout = 0
                    cn3.Dispose()
                    cn.Dispose()
                    ' cn is disposed here because Return skips the Dispose after the loop. As a
                    ' result, each call pushes at most one price.
                    Return

                End If
                cn1.Dispose()

            End While
            cn.Dispose()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' This is the last link of the upload chain. insert_new_inventory_online runs here on the
    ''' worker thread and again in the completion handler.
    ''' </summary>
    Private Sub upload_inventory_summary_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles upload_inventory_summary.DoWork
        Try

            CheckForIllegalCrossThreadCalls = False

            insert_new_inventory_online()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The completion handler starts no other worker, so the upload chain ends here.
    ''' </summary>
    Private Sub upload_inventory_summary_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles upload_inventory_summary.RunWorkerCompleted
        Try
            insert_new_inventory_online()

        Catch ex As Exception

        End Try

    End Sub
End Class
