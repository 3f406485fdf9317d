' Saves the form's web and company settings as rows in account_usersettings, keyed by the location
' column, when the save label or its toolbar button is clicked. The save first checks that the
' entered UCN matches any UCN already stored, and writes nothing if it differs. Each setting is
' then replaced by deleting its rows and inserting a fresh one, with the UCN rows written last.
' The form is reloaded through Form1_Load so its controls show what was stored. Every statement
' opens its own connection from Class1.strconnection and is not wrapped in a transaction.
Imports System.Data.SqlClient
Imports System.Net.Mime.MediaTypeNames
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Drawing2D
Imports System.Data.Odbc


Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Runs the whole save, guarded by two checks: an empty ucn box or an empty companyxid2 box
    ''' stops it with a message before any database work. Each step commits on its own, so an
    ''' exception partway leaves the earlier deletes and inserts in place and the later settings
    ''' missing.
    ''' </summary>
    Private Sub ToolStripLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripLabel1.Click
        ' The password panel is shown before validation, so it appears even when the save is
        ' refused.
        password_panel.Visible = True
        If ucn.Text = "" Then
            MsgBox("ucn can't be empty")
        Else
            ' Exits before cn15 is created, so there is no connection to close on this path.
            If companyxid2.Text = "" Then MsgBox("Main Company ID can't be empty") : Exit Sub
            Dim cn15 As SqlConnection
            Dim sql15 As String
            cn15 = New SqlConnection(Class1.strconnection)
            ' The UCN rows written at the end of this method hold 'UCN' in location and the code
            ' in homepage; a row with another code refuses the save.
            sql15 = "Select * from account_usersettings  where  location = 'UCN' and homepage !=@ucn "
            cn15.Open()
            Dim command15 As SqlCommand
            Dim dr10 As SqlDataReader
            command15 = New SqlCommand(sql15, cn15)
            ' The typed code is compared as a parameter, so quotes in it cannot change the query.
            command15.Parameters.AddWithValue("@ucn", ucn.Text)
            dr10 = command15.ExecuteReader()

            ' Any UCN row holding a different code blocks the save. For example, stored rows hold
            ' "A" and the user types "B": a row is found, "A" is shown and put back into the box,
            ' and nothing is written. Typing "A", or having no UCN rows yet, finds nothing and the
            ' save goes on.
            If dr10.Read = True Then
                MsgBox("You already have UCN named: " & dr10("homepage"))
                ucn.Text = dr10("homepage")
            Else
                Dim cn3 As SqlConnection
                Dim sql3 As String
                cn3 = New SqlConnection(Class1.strconnection)
                ' Deleting every web_upload row before inserting leaves exactly one such row after
                ' the insert.
                sql3 = "delete from account_usersettings where  location ='web_upload' "
                cn3.Open()
                Dim command3 As SqlCommand
                command3 = New SqlCommand(sql3, cn3)
                command3.ExecuteNonQuery()
                command3.CommandTimeout = 0
                cn3.Dispose()
                Dim cn4 As SqlConnection
                Dim sql4 As String
                cn4 = New SqlConnection(Class1.strconnection)
                sql4 = "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@homepage,'web_upload',@companyxid,@companyx,@companyxgroup)"
                cn4.Open()
                Dim command4 As SqlCommand
                Dim dr11 As SqlDataReader
                command4 = New SqlCommand(sql4, cn4)
                command4.Parameters.AddWithValue("@homepage", companyxid3.Text)
                ' A Nothing field is stored as an empty string through If(x, ""), and the same
                ' pattern is used for every shared value below.
                command4.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                command4.Parameters.AddWithValue("@companyx", If(companyx, ""))
                command4.Parameters.AddWithValue("@companyxgroup", If(companyxgroup, ""))
                dr11 = command4.ExecuteReader()
                command4.CommandTimeout = 0
                cn4.Dispose()
                Beep()
                ''''insert ftp
                Dim cn9 As SqlConnection
                Dim sql9 As String
                cn9 = New SqlConnection(Class1.strconnection)
                ' Same delete-then-insert pattern as web_upload, storing companyxid4's text in
                ' homepage.
                sql9 = "delete from account_usersettings where  location ='web_ftp' "
                cn9.Open()
                Dim command9 As SqlCommand
                command9 = New SqlCommand(sql9, cn9)
                command9.ExecuteNonQuery()
                command9.CommandTimeout = 0
                cn9.Dispose()
                Dim cn10 As SqlConnection
                Dim sql10 As String
                cn10 = New SqlConnection(Class1.strconnection)
                sql10 = "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@homepage,'web_ftp',@companyxid,@companyx,@companyxgroup)"
                cn10.Open()
                Dim command10 As SqlCommand
                Dim dr13 As SqlDataReader
                command10 = New SqlCommand(sql10, cn10)
                command10.Parameters.AddWithValue("@homepage", companyxid4.Text)
                command10.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                command10.Parameters.AddWithValue("@companyx", If(companyx, ""))
                command10.Parameters.AddWithValue("@companyxgroup", If(companyxgroup, ""))
                dr13 = command10.ExecuteReader()
                command10.CommandTimeout = 0
                cn10.Dispose()
                Beep()
                ''password

                Dim cn42 As SqlConnection
                Dim sql42 As String
                cn42 = New SqlConnection(Class1.strconnection)
                ' The password box text is stored as entered in homepage, under location
                ' web_password.
                sql42 = "delete from account_usersettings where location ='web_password' "
                cn42.Open()
                Dim command42 As SqlCommand
                command42 = New SqlCommand(sql42, cn42)
                command42.ExecuteNonQuery()
                command42.CommandTimeout = 0
                cn42.Dispose()
                Dim cn41 As SqlConnection
                Dim sql41 As String
                cn41 = New SqlConnection(Class1.strconnection)
                sql41 = "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@homepage,'web_password',@companyxid,@companyx,@companyxgroup)"
                cn41.Open()
                Dim command41 As SqlCommand
                Dim dr40 As SqlDataReader
                command41 = New SqlCommand(sql41, cn41)
                command41.Parameters.AddWithValue("@homepage", password.Text)
                command41.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                command41.Parameters.AddWithValue("@companyx", If(companyx, ""))
                command41.Parameters.AddWithValue("@companyxgroup", If(companyxgroup, ""))
                dr40 = command41.ExecuteReader()
                command41.CommandTimeout = 0
                cn41.Dispose()
                Beep()

                Dim cn48 As SqlConnection
                Dim sql48 As String
                cn48 = New SqlConnection(Class1.strconnection)
                ' Unlike the other deletes, this one only removes web_companyid rows whose
                ' companyxid equals varcompanyxid2, so rows for other company IDs remain.
                sql48 = "delete from account_usersettings where location ='web_companyid' and companyxid =@companyxid"
                cn48.Open()
                Dim command48 As SqlCommand
                command48 = New SqlCommand(sql48, cn48)
                command48.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                command48.ExecuteNonQuery()
                command48.CommandTimeout = 0
                cn48.Dispose()
                Dim cn49 As SqlConnection
                Dim sql49 As String
                cn49 = New SqlConnection(Class1.strconnection)
                sql49 = "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@homepage,'web_companyid',@companyxid,@companyx,@companyxgroup)"
                cn49.Open()
                Dim command49 As SqlCommand
                Dim dr47 As SqlDataReader
                command49 = New SqlCommand(sql49, cn49)
                command49.Parameters.AddWithValue("@homepage", companyxid4.Text)
                ' This insert takes companyxid and companyx from the text boxes rather than the
                ' varcompanyxid2 and companyx fields used by the delete above.
                command49.Parameters.AddWithValue("@companyxid", companyxid2.Text)
                command49.Parameters.AddWithValue("@companyx", companyxid3.Text)
                command49.Parameters.AddWithValue("@companyxgroup", If(companyxgroup, ""))
                dr47 = command49.ExecuteReader()
                command49.CommandTimeout = 0
                cn49.Dispose()
                Beep()

                ''' insert companyx
                Dim cn27 As SqlConnection
                Dim sql27 As String
                cn27 = New SqlConnection(Class1.strconnection)
                sql27 = "delete from account_usersettings where  location ='web_companyname' "
                cn27.Open()
                Dim command27 As SqlCommand
                command27 = New SqlCommand(sql27, cn27)
                command27.ExecuteNonQuery()
                command27.CommandTimeout = 0
                cn27.Dispose()
                Dim cn28 As SqlConnection
                Dim sql28 As String
                cn28 = New SqlConnection(Class1.strconnection)
                ' @companyx fills both homepage and companyx, so the company name appears twice in
                ' this row.
                sql28 = "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@companyx,'web_companyname',@companyxid,@companyx,@companyxgroup)"
                cn28.Open()
                Dim command28 As SqlCommand
                Dim dr21 As SqlDataReader
                command28 = New SqlCommand(sql28, cn28)
                command28.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                command28.Parameters.AddWithValue("@companyx", If(companyx, ""))
                command28.Parameters.AddWithValue("@companyxgroup", If(companyxgroup, ""))
                dr21 = command28.ExecuteReader()
                command28.CommandTimeout = 0
                cn28.Dispose()
                Beep()

                ''' insert companygroup
                Dim cn29 As SqlConnection
                Dim sql29 As String
                cn29 = New SqlConnection(Class1.strconnection)
                sql29 = "delete from account_usersettings where location ='web_companygroup' "
                cn29.Open()
                Dim command29 As SqlCommand
                command29 = New SqlCommand(sql29, cn29)
                command29.ExecuteNonQuery()
                command29.CommandTimeout = 0
                cn29.Dispose()
                Dim cn30 As SqlConnection
                Dim sql30 As String
                cn30 = New SqlConnection(Class1.strconnection)
                ' @companyxgroup fills both homepage and companyxgroup, mirroring the company-name
                ' row above.
                sql30 = "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@companyxgroup,'web_companygroup',@companyxid,@companyx,@companyxgroup)"
                cn30.Open()
                Dim command30 As SqlCommand
                Dim dr23 As SqlDataReader
                command30 = New SqlCommand(sql30, cn30)
                command30.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                command30.Parameters.AddWithValue("@companyx", If(companyx, ""))
                command30.Parameters.AddWithValue("@companyxgroup", If(companyxgroup, ""))
                dr23 = command30.ExecuteReader()
                command30.CommandTimeout = 0
                cn30.Dispose()
                Beep()

                ' These steps run before the UCN rows are replaced, so this reload still sees the
                ' old UCN rows.
                CheckBox1.Checked = True
                Form1_Load(sender, e)
                WindowState = FormWindowState.Normal

                ''' insert UCN
                Dim cn39 As SqlConnection
                Dim sql39 As String
                cn39 = New SqlConnection(Class1.strconnection)
                ' All UCN rows are removed, whatever company they belong to, before the three new
                ' ones are inserted.
                sql39 = "delete from account_usersettings where location ='UCN' "
                cn39.Open()
                Dim command39 As SqlCommand
                command39 = New SqlCommand(sql39, cn39)
                command39.ExecuteNonQuery()
                command39.CommandTimeout = 0
                cn39.Dispose()
                Dim cn40 As SqlConnection
                Dim sql40 As String
                cn40 = New SqlConnection(Class1.strconnection)
                ' One batch inserts three UCN rows with the same code, one for each of
                ' varcompanyxid2, varcompanyxid3 and varcompanyxid4. These are the rows the check
                ' at the start of the method reads.
                sql40 = "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@ucn,'UCN',@companyxid2,@companyx,@companyxgroup);insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@ucn,'UCN',@companyxid3,@companyx,@companyxgroup);insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@ucn,'UCN',@companyxid4,@companyx,@companyxgroup)"
                cn40.Open()
                Dim command40 As SqlCommand
                Dim dr39 As SqlDataReader
                command40 = New SqlCommand(sql40, cn40)
                command40.Parameters.AddWithValue("@ucn", ucn.Text)
                command40.Parameters.AddWithValue("@companyxid2", If(varcompanyxid2, ""))
                command40.Parameters.AddWithValue("@companyxid3", If(varcompanyxid3, ""))
                command40.Parameters.AddWithValue("@companyxid4", If(varcompanyxid4, ""))
                command40.Parameters.AddWithValue("@companyx", If(companyx, ""))
                command40.Parameters.AddWithValue("@companyxgroup", If(companyxgroup, ""))
                dr39 = command40.ExecuteReader()
                command40.CommandTimeout = 0
                cn40.Dispose()
                Beep()
                ' A second reload after the UCN rows are written, so the form reflects the final
                ' state.
                Form1_Load(sender, e)
                WindowState = FormWindowState.Normal
            End If
            ' Closing cn15 here covers both branches. The reader dr10 stays open on it during all
            ' of the writes, which use separate connections.
            cn15.Close()
        End If

    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        ' The button reuses the label's handler, passing its own sender and arguments through.
        ToolStripLabel2_Click(sender, e)
    End Sub

    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        ' Same delegation as above, for the third toolbar pair.
        ToolStripLabel3_Click(sender, e)
    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        ' The toolbar button runs the same save as ToolStripLabel1, including both validation
        ' checks.
        ToolStripLabel1_Click(sender, e)
    End Sub
End Class
