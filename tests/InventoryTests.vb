''' <summary>Inventory, price, company info and general-ledger sync loops.</summary>
<Collection("Form1")>
Public Class InventoryTests
    Private Const Item As String = "insert into payroll_accountchart_accountid (companyxid,description,description2,price,inventory_qty,internet,forload,pricechange) values (@p0,@p1,@p1,@p2,10,@p3,@p4,@p5)"

    ''' <summary>
    ''' Scalar gives Nothing when there is no row. Turning DBNull into Nothing as well lets a check
    ''' tell a NULL column (Assert.Null passes) from an empty string (only Assert.Equal with an
    ''' empty string passes).
    ''' </summary>
    Private Shared Function Text(db As String, sql As String, ParamArray values() As Object) As String
        Dim value = Scalar(db, sql, values)
        Return If(value Is Nothing OrElse IsDBNull(value), Nothing, value.ToString())
    End Function

    <Fact>
    Sub Upload_Inventory_sends_waiting_items_online_and_replaces_the_older_online_row()
        ClearDatabases()
        SeedCompany()
        ' The local row waits for upload (update) at price 3. The online row for the same item has
        ' an older price and another terminal's tags, so the test can see whether that row is
        ' overwritten or merged.
        Exec(LocalDb, Item, Company, "Soap", 3, "update", Nothing, Nothing)
        Exec(OnlineDb, Item, Company, "Soap", 2, "T2 T1", "done", "T2")
        Dim form = StartForm()
        Try
            ' Controls belong to the form's own thread, so the box is checked through Invoke;
            ' checking it is what starts the upload loop in this test.
            Ui(form, Sub() form.check_upload_inventory.Checked = True)
            ' The upload runs in the background, so the test polls every 200 ms for up to 60 s
            ' until the local row's internet turns to done.
            WaitFor(Function() Text(LocalDb, "select internet from payroll_accountchart_accountid where description2='Soap'") = "done", "the local item marked done")
            Dim online = Rows(OnlineDb, "select price, internet, forload, pricechange from payroll_accountchart_accountid where description2='Soap'")
            ' There is one online Soap row, with price 3, internet T1 and no forload or
            ' pricechange. The older row was replaced rather than updated in place, so its T2 tags
            ' are gone.
            Assert.Equal(1, online.Rows.Count)
            Assert.Equal(3.0, CDbl(online.Rows(0)("price")))
            Assert.Equal("T1", online.Rows(0)("internet"))
            Assert.True(IsDBNull(online.Rows(0)("forload")) AndAlso IsDBNull(online.Rows(0)("pricechange")))
            ' The checkbox state is kept as a settings row keyed by location, with the terminal
            ' name in homepage.
            Assert.Equal("T1", Text(LocalDb, "select homepage from account_usersettings where location='upload_all_records_check_box' and companyxid=@p0", Company))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Download_Bulk_Inventory_takes_another_terminals_item_and_tags_the_online_row()
        ClearDatabases()
        SeedCompany()
        ' Local Soap is already uploaded (done) at price 3. Online Soap at price 5 lists only T2,
        ' so T1 has not taken it yet.
        Exec(LocalDb, Item, Company, "Soap", 3, "done", Nothing, Nothing)
        Exec(OnlineDb, Item, Company, "Soap", 5, "T2", Nothing, Nothing)
        ' Tagged by terminal T12 only: T1 has not taken it.
        Exec(OnlineDb, Item, Company, "Salt", 2, "T12", Nothing, Nothing)
        Dim form = StartForm()
        Try
            ' No setting was seeded, yet the bulk download box is checked once the form has
            ' loaded, so its loop runs without a click.
            Assert.True(form.btn_bulk_download_inventory.Checked)
            ' Matching on price=5 waits for the local row to hold the online price, not just for
            ' its internet column to change.
            WaitFor(Function() Text(LocalDb, "select internet from payroll_accountchart_accountid where description2='Soap' and price=5") = "downloaded", "the downloaded item")
            ' The tag T12 contains T1 as text, and the item must still come down, so a terminal
            ' counts as having a row only when its whole name is in the tag list.
            WaitFor(Function() Text(LocalDb, "select internet from payroll_accountchart_accountid where description2='Salt'") = "downloaded", "the item tagged T12")
            Dim local = Rows(LocalDb, "select price, forload from payroll_accountchart_accountid where description2='Soap'")
            ' There is one local Soap row, so the download updates the existing item rather than
            ' inserting a second one.
            Assert.Equal(1, local.Rows.Count)
            Assert.Equal("done", local.Rows(0)("forload"))
            ' The online tag list gains T1 after a space, and forload turns done online as well.
            Assert.Equal("T2 T1", Text(OnlineDb, "select internet from payroll_accountchart_accountid where description2='Soap'"))
            Assert.Equal("done", Text(OnlineDb, "select forload from payroll_accountchart_accountid where description2='Soap'"))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Price_Upload_sets_the_changed_price_online_for_the_other_terminals()
        ClearDatabases()
        SeedCompany()
        ' A pricechange of update marks a local price change that is waiting to go online.
        Exec(LocalDb, Item, Company, "Soap", 9.5, "done", Nothing, "update")
        Exec(OnlineDb, Item, Company, "Soap", 5, "T1", Nothing, Nothing)
        Dim form = StartForm()
        Try
            Ui(form, Sub() form.chprice.Checked = True)
            ' Online pricechange becomes just T1: the uploading terminal starts a fresh tag list,
            ' leaving the new price untaken for every other terminal.
            WaitFor(Function() Text(OnlineDb, "select pricechange from payroll_accountchart_accountid where description2='Soap'") = "T1", "the online price change")
            Assert.Equal(9.5, CDbl(Scalar(OnlineDb, "select price from payroll_accountchart_accountid where description2='Soap'")))
            ' Locally the update marker gives way to the terminal name.
            Assert.Equal("T1", Text(LocalDb, "select pricechange from payroll_accountchart_accountid where description2='Soap'"))
            Assert.Equal("T1", Text(LocalDb, "select homepage from account_usersettings where location='check_change_price' and companyxid=@p0", Company))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Price_Download_takes_only_prices_not_yet_taken_and_leaves_them_unmarked_locally()
        ClearDatabases()
        SeedCompany()
        Exec(LocalDb, Item, Company, "Soap", 5, "downloaded", "done", Nothing)
        Exec(LocalDb, Item, Company, "Salt", 2, "downloaded", "done", Nothing)
        ' Soap's online price change lists only T2, so T1 has not taken it. Salt's already lists
        ' T1 and must be left alone. Rice's, below, lists only T12.
        Exec(OnlineDb, Item, Company, "Soap", 7.5, "T2 T1", "done", "T2")
        Exec(OnlineDb, Item, Company, "Salt", 4, "T2 T1", "done", "T2 T1")
        Exec(LocalDb, Item, Company, "Rice", 3, "downloaded", "done", Nothing)
        Exec(OnlineDb, Item, Company, "Rice", 6, "T12", "done", "T12")
        Dim form = StartForm()
        Try
            Ui(form, Sub() form.chprice2.Checked = True)
            ' The test waits on the online tags, then checks prices: Soap and Rice come down to
            ' 7.5 and 6, while Salt stays at 2.
            WaitFor(Function() Text(OnlineDb, "select pricechange from payroll_accountchart_accountid where description2='Soap'") = "T2 T1", "the online row tagged")
            ' A price changed by T12 only is one T1 has not taken.
            WaitFor(Function() Text(OnlineDb, "select pricechange from payroll_accountchart_accountid where description2='Rice'") = "T12 T1", "the price of T12 tagged")
            Assert.Equal(6.0, CDbl(Scalar(LocalDb, "select price from payroll_accountchart_accountid where description2='Rice'")))
            Assert.Equal(7.5, CDbl(Scalar(LocalDb, "select price from payroll_accountchart_accountid where description2='Soap'")))
            ' A downloaded price leaves the local pricechange NULL rather than marking it as a
            ' change made on this terminal.
            Assert.Null(Text(LocalDb, "select pricechange from payroll_accountchart_accountid where description2='Soap'"))
            Assert.Equal(2.0, CDbl(Scalar(LocalDb, "select price from payroll_accountchart_accountid where description2='Salt'")))
            ' Salt already listed T1, so neither its local price nor its online tags change.
            Assert.Equal("T2 T1", Text(OnlineDb, "select pricechange from payroll_accountchart_accountid where description2='Salt'"))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Company_Info_Sync_sends_the_password_table_online()
        ClearDatabases()
        SeedCompany()
        ' Both local users have internet NULL, meaning not yet sent. The online admin row still
        ' holds the old password, tagged T1.
        Exec(LocalDb, "insert into password (companyxid,transaction_description,username,password,internet) values (@p0,'Administrator','admin','new',NULL)", Company)
        Exec(LocalDb, "insert into password (companyxid,transaction_description,username,password,internet) values (@p0,NULL,'clerk','pw',NULL)", Company)
        Exec(OnlineDb, "insert into password (companyxid,transaction_description,username,password,internet) values (@p0,'Administrator','admin','old','T1')", Company)
        Dim form = StartForm()
        Try
            Ui(form, Sub() form.upload_company_info.Checked = True)
            ' The wait is on the clerk's row, whose description is NULL locally.
            WaitFor(Function() Text(LocalDb, "select internet from password where username='clerk'") = "done", "the local users marked done")
            ' The clerk's empty description is not the admin's, read just before.
            Assert.Equal("", Text(OnlineDb, "select transaction_description from password where username='clerk'"))
            ' There is one admin row online, with the new password and tagged T1, so the upload
            ' replaced the old row instead of adding one beside it.
            Dim online = Rows(OnlineDb, "select password, internet from password where companyxid=@p0 and username='admin'", Company)
            Assert.Equal(1, online.Rows.Count)
            Assert.Equal("new", online.Rows(0)("password"))
            Assert.Equal("T1", online.Rows(0)("internet"))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Upload_Download_GL_sends_local_journal_rows_and_takes_other_terminals_rows_once()
        ClearDatabases()
        SeedCompany()
        ' @p4 is the internet state and @p5 the description. The rows below cover an upload,
        ' another company's claimed row, a download with a description and a download without one.
        Dim journal = "insert into account_generaljournal (companyxid,journaldescription,debit,credit,internet,description) values (@p0,@p1,@p2,@p3,@p4,@p5)"
        Exec(LocalDb, journal, Company, "Sale 1", 10, 0, "update", Nothing)
        ' Left claimed by a failed run for another company: not this company's upload.
        Exec(LocalDb, journal, "C9", "Other 1", 10, 0, Terminal, Nothing)
        Exec(OnlineDb, journal, Company, "Sale 2", 0, 10, "T2", "Cash")
        Exec(OnlineDb, journal, Company, "Sale 4", 0, 5, "T12", Nothing)
        ' The online sn is read before the form starts, to match against the download_sn the local
        ' copy must carry.
        Dim onlineSn = Scalar(OnlineDb, "select sn from account_generaljournal where journaldescription='Sale 2'").ToString()
        Dim form = StartForm()
        Try
            ' CheckBox1 starts the journal sync, and transactions is already checked after load.
            Ui(form, Sub() form.CheckBox1.Checked = True)
            Assert.True(form.transactions.Checked)
            ' These waits cover the upload (local done), the download tagging (T2 T1) and a T12
            ' row that must still be taken although its tag contains T1 as text.
            WaitFor(Function() Text(LocalDb, "select internet from account_generaljournal where journaldescription='Sale 1'") = "done", "the local journal row marked done")
            WaitFor(Function() Text(OnlineDb, "select internet from account_generaljournal where journaldescription='Sale 2'") = "T2 T1", "the online journal row tagged")
            WaitFor(Function() Text(OnlineDb, "select internet from account_generaljournal where journaldescription='Sale 4'") = "T12 T1", "the row of T12 tagged")
            ' The value must be an empty string, not NULL and not the Cash of Sale 2: Sale 4's
            ' NULL description arrives locally as empty.
            Assert.Equal("", Text(LocalDb, "select description from account_generaljournal where journaldescription='Sale 4'"))
            ' The other company's row keeps its T1 claim and is left untouched by this company's
            ' upload.
            Assert.Equal(Terminal, Text(LocalDb, "select internet from account_generaljournal where journaldescription='Other 1'"))
            ' The uploaded row appears online tagged with the uploading terminal only.
            Assert.Equal("T1", Text(OnlineDb, "select internet from account_generaljournal where journaldescription='Sale 1'"))
            ' There must be one local copy of Sale 2, with the online sn in download_sn, the
            ' credit kept, and internet set to Downloaded (capitalised, unlike the inventory
            ' state).
            Dim local = Rows(LocalDb, "select download_sn, credit, internet from account_generaljournal where journaldescription='Sale 2'")
            Assert.Equal(1, local.Rows.Count)
            Assert.Equal(onlineSn, local.Rows(0)("download_sn"))
            Assert.Equal(10.0, CDbl(local.Rows(0)("credit")))
            Assert.Equal("Downloaded", local.Rows(0)("internet"))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub a_journal_row_already_downloaded_is_not_copied_again_and_the_rows_after_it_follow()
        ClearDatabases()
        SeedCompany()
        ' Here @p0 is download_sn. The online rows pass Nothing, which Exec sends as DBNull.
        Dim journal = "insert into account_generaljournal (download_sn,companyxid,journaldescription,credit,internet) values (@p0,@p1,@p2,10,@p3)"
        Exec(OnlineDb, journal, Nothing, Company, "Sale 2", "T2")
        Exec(OnlineDb, journal, Nothing, Company, "Sale 3", "T2")
        ' Sale 2 came down before, but its online row was not tagged.
        Exec(LocalDb, journal, Scalar(OnlineDb, "select sn from account_generaljournal where journaldescription='Sale 2'").ToString(), Company, "Sale 2", "Downloaded")
        Dim form = StartForm()
        Try
            Ui(form, Sub() form.CheckBox1.Checked = True)
            ' Sale 3 was inserted after Sale 2. Once its tag is in place, the counts show that
            ' Sale 2 was tagged but not copied again, while Sale 3 came down once.
            WaitFor(Function() Text(OnlineDb, "select internet from account_generaljournal where journaldescription='Sale 3'") = "T2 T1", "the later online journal row tagged")
            Assert.Equal("T2 T1", Text(OnlineDb, "select internet from account_generaljournal where journaldescription='Sale 2'"))
            Assert.Equal(1, CInt(Scalar(LocalDb, "select count(*) from account_generaljournal where journaldescription='Sale 2'")))
            Assert.Equal(1, CInt(Scalar(LocalDb, "select count(*) from account_generaljournal where journaldescription='Sale 3'")))
        Finally
            CloseForm(form)
        End Try
    End Sub
End Class
