''' <summary>Start, window and tool strip.</summary>
<Collection("Form1")>
Public Class StartTests
    <Fact>
    Sub Start_loads_the_company_restores_the_option_boxes_and_keeps_to_the_tray()
        ClearDatabases()
        ' The seeded company brings back the reverse_sales box ticked, while check_low_stock,
        ' which is not seeded, stays clear.
        SeedCompany("reverse_sales")
        ' This setting row has no company id. After start, no row with a NULL companyxid remains,
        ' so loading either removes or fills such rows.
        Exec(LocalDb, "insert into account_usersettings (homepage,location,companyxid) values ('x','web_ftp',NULL)")
        Dim form = StartForm()
        Try
            Assert.Equal("C1", form.companyxid2.Text)
            Assert.Equal("C3", form.companyxid4.Text)
            Assert.Equal("T1", form.ucn.Text)
            Assert.Equal("12", form.currentperiod.Text)
            ' The window keeps out of the taskbar and is reached through its visible tray icon.
            Assert.False(form.ShowInTaskbar)
            Assert.True(TrayIcon(form).Visible)
            Assert.True(form.btn_bulk_download_inventory.Checked)
            Assert.True(form.reverse_sales.Checked)
            Assert.False(form.check_low_stock.Checked)
            Assert.Equal(0, CInt(Scalar(LocalDb, "select count(*) from account_usersettings where companyxid is null")))
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub Start_without_a_company_row_leaves_the_company_boxes_empty()
        ClearDatabases()
        Dim form = StartForm()
        Try
            Assert.Equal("", form.companyxid2.Text)
            Assert.Equal("", form.ucn.Text)
            ' The bulk inventory download box is ticked even when no company row exists.
            Assert.True(form.btn_bulk_download_inventory.Checked)
        Finally
            CloseForm(form)
        End Try
    End Sub
End Class
