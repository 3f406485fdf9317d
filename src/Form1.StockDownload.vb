' Loads one pending stock invoice row for the current company and terminal into the form's working
' fields, then hands off to the inventory update step. download_newstock_main queries
' arcadia_acct_invoice3_stock and copies the first matching row, column by column, into form-level
' fields shared across the partial class. It then uses that row's description2 to find an account
' row in payroll_accountchart_accountid on a second connection built from Class1.strconnection. It
' puts that account's inventory_qty into totalqtyy and calls
' update_inventory_qty_and_insert_stock. varcompanyxid2 and ucn.Text must be set before the call,
' and each call handles at most one invoice row.
Imports System.Drawing.Imaging
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The method runs in two stages that pass data only through form fields. If no invoice row
    ''' matches, no field changes and the account lookup is skipped. If an invoice row matches but
    ''' no account row does, the fields stay filled from that row but
    ''' update_inventory_qty_and_insert_stock is not called.
    ''' </summary>
    Public Sub download_newstock_main()
        Try

            ' connection_setting returns the connection string for the invoice database. This
            ' connection carries only the invoice query and its reader.
            Dim connection As SqlConnection = New SqlConnection(connection_setting("SQL5109.site4now.net/db_name_placeholder"))
            Dim dr7_3 As SqlDataReader
            connection.Open()
            Dim command2 As SqlCommand
            ' The internet column holds the codes of terminals that have already taken the row,
            ' separated by spaces, and ucn.Text is this terminal's code. With ucn.Text "T2", rows
            ' whose internet is "T1 T3" or "T21" are returned, but "T1 T2" is skipped. A NULL
            ' internet makes NOT LIKE unknown, so such rows are never returned.
            Dim str9_9 As String = ("select * from arcadia_acct_invoice3_stock where companyxid = @companyxid and  ' ' + internet + ' ' NOT LIKE '% ' + @internet + ' %' AND @internet <> '' ")
            command2 = New SqlCommand(str9_9, connection)
            ' If varcompanyxid2 is Nothing, it is sent as an empty string, so the query still runs
            ' and matches only rows whose companyxid is the empty string.
            command2.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            ' ucn.Text goes into the LIKE pattern as it is. An empty code makes the final
            ' condition false, so no rows return. A % or _ in the code acts as a wildcard: for
            ' example, "T_" also excludes a row that holds "T2".
            command2.Parameters.AddWithValue("@internet", ucn.Text)
            ' dr7_3 stays open on this connection through the whole copy block and the account
            ' lookup. It is released only when connection is closed near the end.
            dr7_3 = command2.ExecuteReader

            ' Read is called once, so only the first matching row is used. The query has no ORDER
            ' BY, so which of several pending rows comes first is up to SQL Server.
            If dr7_3.Read Then

                ' A NULL column sets its field to Nothing, so no field keeps what an earlier call
                ' stored there; item and totalpaid get their own defaults.
                If IsDBNull(dr7_3("companyx")) Then
                    companyx = Nothing
                Else
                    ' Each assignment converts the column's Object value to the field's type at
                    ' run time. A conversion that throws sends control to the Catch, so the fields
                    ' after it, the account lookup and the update call are all skipped for this
                    ' run.
                    companyx = dr7_3("companyx")
                End If

                ' Unlike the other columns, a NULL companyxid leaves the companyxid field as it
                ' was, so it keeps whatever value it had before this call.
                If IsDBNull(dr7_3("companyxid")) Then
                Else
                    companyxid = dr7_3("companyxid")
                End If

                If IsDBNull(dr7_3("companyxgroup")) Then
                    companyxgroup = Nothing
                Else
                    companyxgroup = dr7_3("companyxgroup")
                End If

                ' A non-NULL sn is copied into both sn2x and inventory_snl. On NULL only sn2x is
                ' cleared, and inventory_snl keeps its earlier value.
                If IsDBNull(dr7_3("sn")) Then
                    sn2x = Nothing
                Else
                    sn2x = dr7_3("sn")
                    inventory_snl = dr7_3("sn")
                End If

                If IsDBNull(dr7_3("costing")) Then
                    costingx = Nothing
                Else
                    costingx = dr7_3("costing")
                End If

                If IsDBNull(dr7_3("expensenumber")) Then
                    expensenumberx = Nothing
                Else
                    expensenumberx = dr7_3("expensenumber")
                End If

                If IsDBNull(dr7_3("inventory")) Then
                    inventoryx = Nothing
                Else
                    inventoryx = dr7_3("inventory")
                End If

                If IsDBNull(dr7_3("forload")) Then
                    forloadx = Nothing
                Else
                    forloadx = dr7_3("forload")
                End If

                If IsDBNull(dr7_3("mainsn2")) Then
                    mainsn2x = Nothing
                Else
                    mainsn2x = dr7_3("mainsn2")
                End If

                If IsDBNull(dr7_3("mainsn")) Then
                    mainsnx = Nothing
                Else
                    mainsnx = dr7_3("mainsn")
                End If

                If IsDBNull(dr7_3("withholding")) Then
                    withholdingx = Nothing
                Else
                    withholdingx = dr7_3("withholding")
                End If

                If IsDBNull(dr7_3("contactperson")) Then
                    contactpersonx = Nothing
                Else
                    contactpersonx = dr7_3("contactperson")
                End If

                If IsDBNull(dr7_3("picturecode")) Then
                    picturecodex = Nothing
                Else
                    picturecodex = dr7_3("picturecode")
                End If

                If IsDBNull(dr7_3("otherinvoicenumber")) Then
                    otherinvoicenumberx = Nothing
                Else
                    otherinvoicenumberx = dr7_3("otherinvoicenumber")
                End If

                If IsDBNull(dr7_3("incomedescription")) Then
                    incomedescriptionx = Nothing
                Else
                    incomedescriptionx = dr7_3("incomedescription")
                End If

                If IsDBNull(dr7_3("dmonth")) Then
                    dmonthx = Nothing
                Else
                    dmonthx = dr7_3("dmonth")
                End If

                If IsDBNull(dr7_3("dyear")) Then
                    dyearx = Nothing
                Else
                    dyearx = dr7_3("dyear")
                End If

                If IsDBNull(dr7_3("incomeaccount")) Then
                    incomeaccountx = Nothing
                Else
                    incomeaccountx = dr7_3("incomeaccount")
                End If

                If IsDBNull(dr7_3("account_type")) Then
                    account_typex = Nothing
                Else
                    account_typex = dr7_3("account_type")
                End If

                If IsDBNull(dr7_3("account_description")) Then
                    account_descriptionx = Nothing
                Else
                    account_descriptionx = dr7_3("account_description")
                End If

                If IsDBNull(dr7_3("account_no")) Then
                    account_nox = Nothing
                Else
                    account_nox = dr7_3("account_no")
                End If

                If IsDBNull(dr7_3("status")) Then
                    statusx = Nothing
                Else
                    statusx = dr7_3("status")
                End If

                If IsDBNull(dr7_3("last_item")) Then
                    last_itemx = Nothing
                Else
                    last_itemx = dr7_3("last_item")
                End If

                If IsDBNull(dr7_3("last_title")) Then
                    last_titlex = Nothing
                Else
                    last_titlex = dr7_3("last_title")
                End If

                If IsDBNull(dr7_3("last_dgroup")) Then
                    last_dgroupx = Nothing
                Else
                    last_dgroupx = dr7_3("last_dgroup")
                End If

                If IsDBNull(dr7_3("clientcode")) Then
                    clientcodex = Nothing
                Else
                    clientcodex = dr7_3("clientcode")
                End If

                If IsDBNull(dr7_3("expatriates")) Then
                    expatriatesx = Nothing
                Else
                    expatriatesx = dr7_3("expatriates")
                End If

                If IsDBNull(dr7_3("nationality")) Then
                    nationalityx = Nothing
                Else
                    nationalityx = dr7_3("nationality")
                End If

                If IsDBNull(dr7_3("subfileno")) Then
                    subfilenox = Nothing
                Else
                    subfilenox = dr7_3("subfileno")
                End If

                If IsDBNull(dr7_3("users")) Then
                    usersx = Nothing
                Else
                    usersx = dr7_3("users")
                End If

                If IsDBNull(dr7_3("title")) Then
                    titlex = Nothing
                Else
                    titlex = dr7_3("title")
                End If

                If IsDBNull(dr7_3("dgroup")) Then
                    dgroupx = Nothing
                Else
                    dgroupx = dr7_3("dgroup")
                End If

                If IsDBNull(dr7_3("item")) Then
                    itemx = ""
                Else
                    itemx = dr7_3("item")
                End If

                If IsDBNull(dr7_3("unitqty")) Then
                    unitqtyx = Nothing
                Else
                    unitqtyx = dr7_3("unitqty")
                End If

                If IsDBNull(dr7_3("description")) Then
                    descriptionx = Nothing
                Else
                    descriptionx = dr7_3("description")
                End If

                If IsDBNull(dr7_3("unitprice")) Then
                    unitpricex = Nothing
                Else
                    unitpricex = dr7_3("unitprice")
                End If

                If IsDBNull(dr7_3("tax")) Then
                    taxx = Nothing
                Else
                    taxx = dr7_3("tax")
                End If

                If IsDBNull(dr7_3("incometype")) Then
                    incometypex = Nothing
                Else
                    incometypex = dr7_3("incometype")
                End If

                If IsDBNull(dr7_3("groupname")) Then
                    groupnamex = Nothing
                Else
                    groupnamex = dr7_3("groupname")
                End If

                If IsDBNull(dr7_3("amount")) Then
                    amountx = Nothing
                Else
                    amountx = dr7_3("amount")
                End If

                If IsDBNull(dr7_3("officer")) Then
                    officerx = Nothing
                Else
                    officerx = dr7_3("officer")
                End If

                If IsDBNull(dr7_3("subtotal")) Then
                    subtotalx = Nothing
                Else
                    subtotalx = dr7_3("subtotal")
                End If

                If IsDBNull(dr7_3("totalvat")) Then
                    totalvatx = Nothing
                Else
                    totalvatx = dr7_3("totalvat")
                End If

                If IsDBNull(dr7_3("amountinwords")) Then
                    amountinwordsx = Nothing
                Else
                    amountinwordsx = dr7_3("amountinwords")
                End If

                If IsDBNull(dr7_3("invoicenote")) Then
                    invoicenotex = Nothing
                Else
                    invoicenotex = dr7_3("invoicenote")
                End If

                If IsDBNull(dr7_3("previousbalance")) Then
                    previousbalancex = Nothing
                Else
                    previousbalancex = dr7_3("previousbalance")
                End If

                If IsDBNull(dr7_3("invoiceno")) Then
                    invoicenox = Nothing
                Else
                    invoicenox = dr7_3("invoiceno")
                End If

                If IsDBNull(dr7_3("CompanyName")) Then
                    CompanyNamex = Nothing
                Else
                    CompanyNamex = dr7_3("CompanyName")
                End If

                If IsDBNull(dr7_3("companyaddress")) Then
                    companyaddressx = Nothing
                Else
                    companyaddressx = dr7_3("companyaddress")
                End If

                If IsDBNull(dr7_3("clientname")) Then
                    clientnamex = Nothing
                Else
                    clientnamex = dr7_3("clientname")
                End If

                If IsDBNull(dr7_3("clientaddress")) Then
                    clientaddressx = Nothing
                Else
                    clientaddressx = dr7_3("clientaddress")
                End If

                If IsDBNull(dr7_3("unittotal")) Then
                    unittotalx = Nothing
                Else
                    unittotalx = dr7_3("unittotal")
                End If

                If IsDBNull(dr7_3("vat")) Then
                    vatx = Nothing
                Else
                    vatx = dr7_3("vat")
                End If

                If IsDBNull(dr7_3("Name")) Then
                    Namex = Nothing
                Else
                    Namex = dr7_3("Name")
                End If

                If IsDBNull(dr7_3("Type")) Then
                    Typex = Nothing
                Else
                    Typex = dr7_3("Type")
                End If

                If IsDBNull(dr7_3("picture")) Then
                    picturex = Nothing
                Else
                    picturex = dr7_3("picture")
                End If

                If IsDBNull(dr7_3("othernote")) Then
                    othernotex = Nothing
                Else
                    othernotex = dr7_3("othernote")
                End If

                If IsDBNull(dr7_3("tin")) Then
                    tinx = Nothing
                Else
                    tinx = dr7_3("tin")
                End If

                If IsDBNull(dr7_3("bankinfo")) Then
                    bankinfox = Nothing
                Else
                    bankinfox = dr7_3("bankinfo")
                End If

                If IsDBNull(dr7_3("type2")) Then
                    type2x = Nothing
                Else
                    type2x = dr7_3("type2")
                End If

                If IsDBNull(dr7_3("ddate")) Then
                    ddatex = Nothing
                Else
                    ddatex = dr7_3("ddate")
                End If

                ' description2x is the key for the account lookup below. If this column is NULL,
                ' description2x becomes Nothing and the lookup searches for description2 equal to
                ' the empty string.
                If IsDBNull(dr7_3("description2")) Then
                    description2x = Nothing
                Else
                    description2x = dr7_3("description2")
                End If

                If IsDBNull(dr7_3("expense_number")) Then
                    expense_numberx = Nothing
                Else
                    expense_numberx = dr7_3("expense_number")
                End If

                If IsDBNull(dr7_3("expense_amount")) Then
                    expense_amountx = Nothing
                Else
                    expense_amountx = dr7_3("expense_amount")
                End If

                If IsDBNull(dr7_3("total_qty")) Then
                    total_qtyx = Nothing
                Else
                    total_qtyx = dr7_3("total_qty")
                End If

                If IsDBNull(dr7_3("expiry_date")) Then
                    expiry_datex = Nothing
                Else
                    expiry_datex = dr7_3("expiry_date")
                End If

                If IsDBNull(dr7_3("expiry")) Then
                    expiryx = Nothing
                Else
                    expiryx = dr7_3("expiry")
                End If

                If IsDBNull(dr7_3("totalpayable")) Then
                    totalpayablex = Nothing
                Else
                    totalpayablex = dr7_3("totalpayable")
                End If

                If IsDBNull(dr7_3("totalpaid")) Then
                    totalpaidx = 0
                Else
                    totalpaidx = dr7_3("totalpaid")
                End If

                If IsDBNull(dr7_3("balance")) Then
                    balancex = Nothing
                Else
                    balancex = dr7_3("balance")
                End If

                If IsDBNull(dr7_3("barcode")) Then
                    barcodex = Nothing
                Else
                    barcodex = dr7_3("barcode")
                End If

                ' varinternet receives the space-separated terminal codes that the query filtered
                ' on, in the form stored in the row.
                If IsDBNull(dr7_3("internet")) Then
                    varinternet = Nothing
                Else
                    varinternet = dr7_3("internet")
                End If

                ' A second connection is opened because dr7_3 still holds the first one open, and
                ' a SqlConnection without MARS allows only one open reader at a time.
                connection_lookup = New SqlConnection(Class1.strconnection)
                connection_lookup.Open()

                ' The account row is matched on the same company filter plus the invoice row's
                ' description2; a NULL one is sent as an empty string.
                strquery_lookup = "select * from payroll_accountchart_accountid where companyxid = @companyxid and description2 = @description2"
                recordinsert_lookup = New SqlCommand(strquery_lookup, connection_lookup)
                ' The account search uses the same company filter as the invoice query, with the
                ' same empty-string fallback.
                recordinsert_lookup.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                recordinsert_lookup.Parameters.AddWithValue("@description2", If(description2x, ""))
                ' A CommandTimeout of 0 makes the lookup wait with no time limit instead of
                ' failing after the default 30 seconds.
                recordinsert_lookup.CommandTimeout = 0
                searchrecord_lookup = recordinsert_lookup.ExecuteReader
                ' Only the first matching account row is read. If there is none, totalqtyy keeps
                ' its earlier value and the update step does not run.
                If searchrecord_lookup.Read Then
                    If IsDBNull(searchrecord_lookup("inventory_qty")) Then
                        ' An account with a NULL quantity starts from zero.
                        totalqtyy = 0
                    Else
                        ' For example, an inventory_qty of 12 gives a totalqtyy of 12 before the
                        ' handoff. The value is converted to totalqtyy's type the same way as the
                        ' invoice fields.
                        totalqtyy = searchrecord_lookup("inventory_qty")
                    End If
                    ' This call runs while both readers and both connections are still open,
                    ' before either Close below. The fields it can see are the ones just filled
                    ' from this invoice row.
                    update_inventory_qty_and_insert_stock()
                End If
                ' connection_lookup, recordinsert_lookup and searchrecord_lookup are form fields,
                ' not locals, so they still refer to this call's objects after it returns.
                connection_lookup.Close()
            End If
            ' Reached whether or not a row matched. Closing the connection also ends dr7_3, which
            ' is never closed on its own.
            connection.Close()
        Catch ex As Exception
            ' Every exception, from opening, querying, converting or the update call, ends the
            ' method here. Nothing is rethrown, so the caller gets no sign of failure beyond the
            ' console message.
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try

    End Sub
End Class
