''' <summary>The sales and stock sync boxes and the deleted sales and stock cycle.</summary>
<Collection("Form1")>
Public Class SyncTests
    ''' <summary>A sales line (also a reprint or stock line: the three tables share these columns).</summary>
    Private Shared Sub SeedLine(db As String, table As String, invoiceno As String, internet As String, Optional qty As Integer = 2)
        ' The table name is joined into the SQL, while @p0 to @p3 take Company, qty, invoiceno and
        ' internet in that order. Every line is item ITEM1 with amount 100, and qty defaults to 2.
        Exec(db, "insert into " & table & " (companyxid,companyx,companyxgroup,status,description2,item,unitqty,amount,invoiceno,end_sales,internet) values (@p0,'Shop','G1','Sale','ITEM1','Item one',@p1,100,@p2,'1/1/1900',@p3)",
             Company, qty, invoiceno, internet)
    End Sub

    ''' <summary>
    ''' Each stock line carries 5 units of ITEM1. That is the amount a stock download adds to
    ''' inventory_qty and a stock deletion takes from it. mainsn defaults to M1.
    ''' </summary>
    Private Shared Sub SeedStock(db As String, table As String, invoiceno As String, internet As String, Optional mainsn As String = "M1")
        Exec(db, "insert into " & table & " (companyxid,companyx,companyxgroup,status,description2,item,unitqty,mainsn,invoiceno,internet) values (@p0,'Shop','G1','Stock','ITEM1','Item one',5,@p1,@p2,@p3)",
             Company, mainsn, invoiceno, internet)
    End Sub

    ''' <summary>
    ''' Reads the local stock count of ITEM1, which is the value the download and delete tests
    ''' check.
    ''' </summary>
    Private Shared Function Qty() As Double
        Return CDbl(Scalar(LocalDb, "select inventory_qty from payroll_accountchart_accountid where description2='ITEM1'"))
    End Function

    Private Shared Function Internet(db As String, table As String, invoiceno As String) As String
        ' Convert.ToString turns DBNull or a missing row into an empty string, so no row and a
        ' NULL internet both read as "".
        Return Convert.ToString(Scalar(db, "select internet from " & table & " where invoiceno=@p0", invoiceno))
    End Function

    <Fact>
    Sub First_Upload_Sales_copies_local_sales_and_reprints_online()
        ClearDatabases()
        SeedCompany()
        SeedLine(LocalDb, "arcadia_acct_invoice3", "INV1", "update")
        SeedLine(LocalDb, "arcadia_acct_invoice3_reprint", "INV2", "update")
        SeedLine(LocalDb, "arcadia_acct_invoice3", "WEB1", "update")
        ' WEB1 has status Web, which the upload passes over: it stays update locally and never
        ' reaches the online table.
        Exec(LocalDb, "update arcadia_acct_invoice3 set status='Web' where invoiceno='WEB1'")
        Dim form = StartForm()
        Try
            Ui(form, Sub() form.Check_upload_sales.Checked = True)
            ' The wait is on the reprint and the sale line is checked at once after it, so the
            ' test counts on sale lines being done no later than reprints.
            WaitFor(Function() Internet(LocalDb, "arcadia_acct_invoice3_reprint", "INV2") = "done", "the reprint line marked done")
            Assert.Equal("done", Internet(LocalDb, "arcadia_acct_invoice3", "INV1"))
            ' Online copies carry the terminal code T1 in internet, while the local lines are
            ' marked done.
            Assert.Equal("T1", Internet(OnlineDb, "arcadia_acct_invoice3", "INV1"))
            Assert.Equal("T1", Internet(OnlineDb, "arcadia_acct_invoice3_reprint", "INV2"))
            Assert.Equal("update", Internet(LocalDb, "arcadia_acct_invoice3", "WEB1"))
            Assert.Equal(0, CInt(Scalar(OnlineDb, "select count(*) from arcadia_acct_invoice3 where invoiceno='WEB1'")))
            ' Ticking the box also stores it as a setting row named after the box, with the
            ' terminal code as homepage.
            Assert.Equal(1, CInt(Scalar(LocalDb, "select count(*) from account_usersettings where location='Check_upload_sales' and homepage='T1'")))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub First_Download_Sales_copies_other_terminals_sales_down_and_reduces_stock()
        ClearDatabases()
        SeedCompany()
        Exec(LocalDb, "insert into payroll_accountchart_accountid (companyxid,description2,inventory_qty) values (@p0,'ITEM1','10')", Company)
        ' INV1 is a T2 sale of 3 units, and OWN1 is this terminal's own sale, which must not come
        ' back down.
        SeedLine(OnlineDb, "arcadia_acct_invoice3", "INV1", "T2", 3)
        SeedLine(OnlineDb, "arcadia_acct_invoice3_reprint", "INV2", "T2")
        SeedLine(OnlineDb, "arcadia_acct_invoice3", "OWN1", "T1")
        ' Tagged by terminal T12 only: T1 has not taken it.
        SeedLine(OnlineDb, "arcadia_acct_invoice3", "INV3", "T12", 2)
        ' Lines with a NULL column after lines that had it: no earlier value is used.
        Exec(OnlineDb, "insert into arcadia_acct_invoice3 (companyxid,status,item,unitqty,amount,invoiceno,end_sales,internet) values (@p0,'Sale','Item one',4,100,'INV4','1/1/1900','T2')", Company)
        Exec(OnlineDb, "insert into arcadia_acct_invoice3_reprint (companyxid,description2,item,unitqty,amount,invoiceno,end_sales,internet) values (@p0,'ITEM1','Item one',1,100,'INV5','1/1/1900','T2')", Company)
        Dim form = StartForm()
        Try
            Ui(form, Sub() form.Check_download_sales.Checked = True)
            ' Each line taken is tagged online by appending a space and this terminal's code, so
            ' T2 becomes T2 T1.
            WaitFor(Function() Internet(OnlineDb, "arcadia_acct_invoice3_reprint", "INV5") = "T2 T1", "the online reprints tagged")
            ' T12 becomes T12 T1, which shows that the check for T1 is not a plain substring match
            ' on the tag.
            WaitFor(Function() Internet(OnlineDb, "arcadia_acct_invoice3", "INV3") = "T12 T1", "the sale of T12 tagged")
            Assert.Equal("T2 T1", Internet(OnlineDb, "arcadia_acct_invoice3", "INV1"))
            Assert.Equal("T2 T1", Internet(OnlineDb, "arcadia_acct_invoice3_reprint", "INV2"))
            Assert.Equal("done", Internet(LocalDb, "arcadia_acct_invoice3", "INV1"))
            Assert.Equal("done", Internet(LocalDb, "arcadia_acct_invoice3_reprint", "INV2"))
            ' INV5 has no status online, and its local copy has none either, rather than one
            ' carried over from the INV2 line before it.
            Assert.Equal("", Convert.ToString(Scalar(LocalDb, "select status from arcadia_acct_invoice3_reprint where invoiceno='INV5'")))
            ' The stock change leaves no marker to wait on, hence the fixed pause.
            Threading.Thread.Sleep(3000)
            ' INV4 names no item, so only INV1 and INV3 come off ITEM1.
            Assert.Equal(5.0, Qty())
            ' OWN1 is tagged only T1, so it is not copied down and no local row exists.
            Assert.Equal("", Internet(LocalDb, "arcadia_acct_invoice3", "OWN1"))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub First_Upload_Stock_copies_local_stock_lines_online()
        ClearDatabases()
        SeedCompany()
        SeedStock(LocalDb, "arcadia_acct_invoice3_stock", "S1", "update")
        ' S2 has a NULL internet, yet it is uploaded just like the update line S1.
        SeedStock(LocalDb, "arcadia_acct_invoice3_stock", "S2", Nothing)
        Dim form = StartForm()
        Try
            Ui(form, Sub() form.Check_upload_stock.Checked = True)
            WaitFor(Function() Internet(LocalDb, "arcadia_acct_invoice3_stock", "S2") = "done", "the stock lines marked done")
            Assert.Equal("done", Internet(LocalDb, "arcadia_acct_invoice3_stock", "S1"))
            Assert.Equal("T1", Internet(OnlineDb, "arcadia_acct_invoice3_stock", "S1"))
            Assert.Equal("T1", Internet(OnlineDb, "arcadia_acct_invoice3_stock", "S2"))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub First_Download_Stocks_copies_other_terminals_stock_down_and_adds_it()
        ClearDatabases()
        SeedCompany()
        Exec(LocalDb, "insert into payroll_accountchart_accountid (companyxid,description2,inventory_qty) values (@p0,'ITEM1','10')", Company)
        ' S1 from T2 and S2 from T12 add 5 units each: 10 + 5 + 5 = 20.
        SeedStock(OnlineDb, "arcadia_acct_invoice3_stock", "S1", "T2")
        SeedStock(OnlineDb, "arcadia_acct_invoice3_stock", "S2", "T12", "M2")
        Dim form = StartForm()
        Try
            Ui(form, Sub() form.check_download_stock.Checked = True)
            ' Stock copied down is marked downloaded locally, whereas sales are marked done.
            WaitFor(Function() Internet(LocalDb, "arcadia_acct_invoice3_stock", "S1") = "downloaded", "the stock line copied down")
            ' Tagged by terminal T12 only: T1 has not taken it.
            WaitFor(Function() Internet(LocalDb, "arcadia_acct_invoice3_stock", "S2") = "downloaded", "the stock line of T12 copied down")
            Assert.Equal("T2 T1", Internet(OnlineDb, "arcadia_acct_invoice3_stock", "S1"))
            ' Besides its T1 tag, the online line also gets forload set to done.
            Assert.Equal("done", CStr(Scalar(OnlineDb, "select forload from arcadia_acct_invoice3_stock where invoiceno='S1'")))
            Assert.Equal(20.0, Qty())
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Upload_Transactions_sends_and_fetches_deleted_sales_and_deleted_stock()
        ClearDatabases()
        ' The stock download box is also restored ticked at start.
        SeedCompany("check_download_stock")
        SeedLine(LocalDb, "arcadia_acct_invoice3_deleted", "D1", "update")
        SeedLine(OnlineDb, "arcadia_acct_invoice3_deleted", "D2", "T2")
        SeedStock(LocalDb, "arcadia_acct_invoice3_stock_deleted", "SD1", "update")
        SeedStock(OnlineDb, "arcadia_acct_invoice3_stock_deleted", "SD2", "T2")
        ' Online deletions no terminal has taken yet (no internet value).
        SeedLine(OnlineDb, "arcadia_acct_invoice3_deleted", "D3", Nothing)
        SeedStock(OnlineDb, "arcadia_acct_invoice3_stock_deleted", "SD3", Nothing)
        Dim form = StartForm()
        Try
            ' One box drives both directions for deleted sales and deleted stock. Local update
            ' lines go up tagged T1 and are marked done. Lines from other terminals, and untagged
            ' online lines, come down marked downloaded.
            Ui(form, Sub() form.reversed_transaction_chk.Checked = True)
            WaitFor(Function() Internet(LocalDb, "arcadia_acct_invoice3_stock_deleted", "SD2") = "downloaded", "the deleted stock line copied down")
            WaitFor(Function() Internet(LocalDb, "arcadia_acct_invoice3_stock_deleted", "SD3") = "downloaded" AndAlso
                               Internet(LocalDb, "arcadia_acct_invoice3_deleted", "D3") = "downloaded", "the deletions with no internet value copied down")
            Assert.Equal("done", Internet(LocalDb, "arcadia_acct_invoice3_deleted", "D1"))
            Assert.Equal("T1", Internet(OnlineDb, "arcadia_acct_invoice3_deleted", "D1"))
            Assert.Equal("downloaded", Internet(LocalDb, "arcadia_acct_invoice3_deleted", "D2"))
            ' This cycle appends two spaces before the code, so T2 becomes T2  T1, unlike the
            ' single space used by the sales download.
            Assert.Equal("T2  T1", Internet(OnlineDb, "arcadia_acct_invoice3_deleted", "D2"))
            Assert.Equal("done", Internet(LocalDb, "arcadia_acct_invoice3_stock_deleted", "SD1"))
            Assert.Equal("T1", Internet(OnlineDb, "arcadia_acct_invoice3_stock_deleted", "SD1"))
            Assert.Equal("T2  T1", Internet(OnlineDb, "arcadia_acct_invoice3_stock_deleted", "SD2"))
            ' The box state is saved as exactly one setting row.
            Assert.Equal(1, CInt(Scalar(LocalDb, "select count(*) from account_usersettings where location='reversed_transaction_chk'")))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Delete_Reversed_Sales_removes_the_deleted_invoice_lines()
        ClearDatabases()
        SeedCompany()
        ' There are two INV1 lines under mainsn M1 and one INV3 line under M2.
        Exec(LocalDb, "insert into arcadia_acct_invoice3 (companyxid,mainsn,invoiceno,internet) values (@p0,'M1','INV1','done'),(@p0,'M1','INV1','done'),(@p0,'M2','INV3','done')", Company)
        Exec(LocalDb, "insert into arcadia_acct_invoice3_deleted (companyxid,mainsn,invoiceno,internet) values (@p0,'M1','INV1','downloaded')", Company)
        Dim form = StartForm()
        Try
            ' The reverse_transaction box applies sales deletions, and a deletion row is marked
            ' deleted_in once its lines are gone.
            Ui(form, Sub() form.reverse_transaction.Checked = True)
            WaitFor(Function() Internet(LocalDb, "arcadia_acct_invoice3_deleted", "INV1") = "deleted_in", "the deletion applied")
            ' Both INV1 lines go, matching the single deletion row, and INV3 stays.
            Assert.Equal({"INV3"}, Rows(LocalDb, "select invoiceno from arcadia_acct_invoice3").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Delete_Reversed_Stock_removes_the_deleted_stock_lines_and_their_quantity()
        ClearDatabases()
        SeedCompany()
        Exec(LocalDb, "insert into payroll_accountchart_accountid (companyxid,description2,inventory_qty) values (@p0,'ITEM1','10')", Company)
        ' S1 and S3 hold 5 units each, and only S1 has a deletion row.
        SeedStock(LocalDb, "arcadia_acct_invoice3_stock", "S1", "downloaded")
        SeedStock(LocalDb, "arcadia_acct_invoice3_stock", "S3", "downloaded", "M3")
        SeedStock(LocalDb, "arcadia_acct_invoice3_stock_deleted", "S1", "downloaded")
        Dim form = StartForm()
        Try
            ' Here the reverse_sales box, not reverse_transaction, applies the stock deletions.
            Ui(form, Sub() form.reverse_sales.Checked = True)
            WaitFor(Function() Internet(LocalDb, "arcadia_acct_invoice3_stock_deleted", "S1") = "deleted_in", "the stock deletion applied")
            Assert.Equal({"S3"}, Rows(LocalDb, "select invoiceno from arcadia_acct_invoice3_stock").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
            ' Only S1's 5 units come off, 10 - 5 = 5, while S3 takes nothing off.
            Assert.Equal(5.0, Qty())
        Finally
            CloseForm(form)
        End Try
    End Sub
End Class
