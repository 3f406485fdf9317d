Imports System.ComponentModel
Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Mirrors password rows from the central database (connection from connection_setting) into
    ''' the local database (Class1.strconnection) for the company in varcompanyxid2. The select
    ''' returns only rows whose internet list does not yet hold ucn.Text. Each row goes through
    ''' delete-local, insert-local, then append-to-central. The last step drops the row from the
    ''' next run of the same select, so repeated calls copy each row once per ucn value. An
    ''' exception at any point ends the loop; the empty Catch discards it, and rows already handled
    ''' stay copied.
    ''' </summary>
    Sub download_user_sub()
        Try


            Dim cn As SqlConnection
            cn = New SqlConnection(connection_setting("sql.example/central_db"))
            cn.Open()

            Dim sql As String
            Dim cmd As SqlCommand
            Dim dr As SqlDataReader

            ' The spaces around internet and around @ucn make the LIKE match whole space-separated
            ' tokens only. With internet "PC1 PC12" and ucn "PC1", ' PC1 PC12 ' LIKE '% PC1 %' is
            ' true, so the row is left out. With ucn "PC2" it is false, so the row is returned. A
            ' NULL internet makes the concatenation NULL, so the explicit IS NULL branch is what
            ' lets such rows through. An empty ucn returns only NULL-internet rows, because of
            ' @ucn <> ''.
            sql = "select * from password where companyxid =@companyxid and  ((' ' + internet + ' ' NOT LIKE '% ' + @ucn + ' %' AND @ucn <> '') OR internet IS NULL)"

            cmd = New SqlCommand(sql, cn)
            ' When varcompanyxid2 is Nothing, the filter becomes companyxid = '', so only rows
            ' stored with an empty company id are returned.
            cmd.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            cmd.Parameters.AddWithValue("@ucn", ucn.Text)
            dr = cmd.ExecuteReader

            ' Every column is copied into form-level fields shared with downloading_user_main. The
            ' delete, insert and update further down read those fields, so they must run after all
            ' assignments for the current row and before the next Read.
            While (dr.Read = True)
                ' cmsnluser2 keeps the central sn of this row, for the update at the end of the
                ' iteration.
                If IsDBNull(dr.Item("sn")) Then
                    cmsnluser2 = Nothing
                Else
                    cmsnluser2 = dr("sn")
                End If
                ' A NULL companyxid cannot satisfy the equality in the WHERE clause, so this
                ' branch leaves the filter value in place rather than clearing it.
                If IsDBNull(dr.Item("companyxid")) Then

                Else
                    varcompanyxid2 = dr("companyxid")
                End If

                If IsDBNull(dr.Item("companyx")) Then
                    companyx = Nothing
                Else
                    companyx = dr("companyx")
                End If
                If IsDBNull(dr.Item("companyxgroup")) Then
                    companyxgroup = Nothing
                Else
                    companyxgroup = dr("companyxgroup")
                End If
                If IsDBNull(dr.Item("access")) Then
                    access = Nothing
                Else
                    access = dr("access")
                End If
                If IsDBNull(dr.Item("access_type")) Then
                    access_type = Nothing
                Else
                    access_type = dr("access_type")
                End If
                If IsDBNull(dr.Item("transaction_description")) Then
                    transaction_description = Nothing
                Else
                    transaction_description = dr("transaction_description")
                End If
                If IsDBNull(dr.Item("transaction_page")) Then
                    transaction_page = Nothing
                Else
                    transaction_page = dr("transaction_page")
                End If
                If IsDBNull(dr.Item("sub_module")) Then
                    sub_module = Nothing
                Else
                    sub_module = dr("sub_module")
                End If
                If IsDBNull(dr.Item("last_module")) Then
                    last_module = Nothing
                Else
                    last_module = dr("last_module")
                End If
                If IsDBNull(dr.Item("select_company")) Then
                    select_company = Nothing
                Else
                    select_company = dr("select_company")
                End If
                If IsDBNull(dr.Item("fileno")) Then
                    fileno = Nothing
                Else
                    fileno = dr("fileno")
                End If
                If IsDBNull(dr.Item("username")) Then
                    username = Nothing
                Else
                    username = dr("username")
                End If
                ' The password travels through the password control's Text, not a field. NULL
                ' becomes "", and the insert below reads it back from the control.
                If IsDBNull(dr.Item("password")) Then
                    password.Text = ""
                Else
                    password.Text = dr("password")
                End If
                If IsDBNull(dr.Item("Type")) Then
                    [Type] = Nothing
                Else
                    [Type] = dr("Type")
                End If
                If IsDBNull(dr.Item("moudle")) Then
                    moudle = Nothing
                Else
                    moudle = dr("moudle")
                End If
                If IsDBNull(dr.Item("keyid")) Then
                    keyid = Nothing
                Else
                    keyid = dr("keyid")
                End If
                If IsDBNull(dr.Item("keyname")) Then
                    keyname = Nothing
                Else
                    keyname = dr("keyname")
                End If
                If IsDBNull(dr.Item("logintime")) Then
                    logintime = Nothing
                Else
                    logintime = dr("logintime")
                End If
                If IsDBNull(dr.Item("logouttime")) Then
                    logouttime = Nothing
                Else
                    logouttime = dr("logouttime")
                End If
                If IsDBNull(dr.Item("ddate")) Then
                    ddate = Nothing
                Else
                    ddate = dr("ddate")
                End If
                If IsDBNull(dr.Item("Action")) Then
                    Action = Nothing
                Else
                    Action = dr("Action")
                End If
                If IsDBNull(dr.Item("access_code")) Then
                    access_code = Nothing
                Else
                    access_code = dr("access_code")
                End If
                If IsDBNull(dr.Item("module_name")) Then
                    module_name = Nothing
                Else
                    module_name = dr("module_name")
                End If
                If IsDBNull(dr.Item("module_description")) Then
                    module_description = Nothing
                Else
                    module_description = dr("module_description")
                End If
                If IsDBNull(dr.Item("access_level")) Then
                    access_level = Nothing
                Else
                    access_level = dr("access_level")
                End If
                ' The internet value read here is the one the central update later extends. If it
                ' is Nothing, the & there treats it as an empty string.
                If IsDBNull(dr.Item("internet")) Then
                    internet = Nothing
                Else
                    internet = dr("internet")
                End If


                ' A separate local connection is used while the central reader dr is still open.
                ' The delete removes any earlier local copy with the same company,
                ' transaction_description and username, so the insert does not add a duplicate.
                ' Nothing fields become "" here, so local rows holding NULL in those columns do
                ' not match.
                Dim cn1 As SqlConnection
                cn1 = New SqlConnection(Class1.strconnection)
                cn1.Open()

                Dim sql1 As String
                Dim cmd1 As SqlCommand
                sql1 = "delete from password where companyxid =@companyxid and transaction_description =@transaction_description and username =@username "
                cmd1 = New SqlCommand(sql1, cn1)
                cmd1.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cmd1.Parameters.AddWithValue("@transaction_description", If(transaction_description, ""))
                cmd1.Parameters.AddWithValue("@username", If(username, ""))
                cmd1.ExecuteNonQuery()
                cmd1.CommandTimeout = 0
                cn1.Dispose()

                Dim cn2 As SqlConnection
                cn2 = New SqlConnection(Class1.strconnection)
                cn2.Open()
                Dim sql2 As String
                Dim cmd2 As SqlCommand
                Dim dr2 As SqlDataReader
                ' sn is not in the column list, so the local row does not take the central key.
                ' internet is given ucn.Text instead of the central list.
                sql2 = "insert into password (companyxid,companyx,companyxgroup,access,access_type,transaction_description,transaction_page,sub_module,last_module,select_company,fileno,username,password,Type,moudle,keyid,keyname,logintime,logouttime,ddate,Action,access_code,module_name,module_description,access_level,internet) values (@companyxid,@companyx,@companyxgroup,@access,@access_type,@transaction_description,@transaction_page,@sub_module,@last_module,@select_company,@fileno,@username,@password,@Type,@moudle,@keyid,@keyname,@logintime,@logouttime,@ddate,@Action,@access_code,@module_name,@module_description,@access_level,@internet)"
                cmd2 = New SqlCommand(sql2, cn2)
                cmd2.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cmd2.Parameters.AddWithValue("@companyx", If(companyx, ""))
                cmd2.Parameters.AddWithValue("@companyxgroup", If(companyxgroup, ""))
                cmd2.Parameters.AddWithValue("@access", If(access, ""))
                cmd2.Parameters.AddWithValue("@access_type", If(access_type, ""))
                cmd2.Parameters.AddWithValue("@transaction_description", If(transaction_description, ""))
                cmd2.Parameters.AddWithValue("@transaction_page", If(transaction_page, ""))
                cmd2.Parameters.AddWithValue("@sub_module", If(sub_module, ""))
                cmd2.Parameters.AddWithValue("@last_module", If(last_module, ""))
                cmd2.Parameters.AddWithValue("@select_company", If(select_company, ""))
                cmd2.Parameters.AddWithValue("@fileno", If(fileno, ""))
                cmd2.Parameters.AddWithValue("@username", If(username, ""))
                cmd2.Parameters.AddWithValue("@password", password.Text)
                cmd2.Parameters.AddWithValue("@Type", If([Type], ""))
                cmd2.Parameters.AddWithValue("@moudle", If(moudle, ""))
                cmd2.Parameters.AddWithValue("@keyid", If(keyid, ""))
                cmd2.Parameters.AddWithValue("@keyname", If(keyname, ""))
                cmd2.Parameters.AddWithValue("@logintime", If(logintime, ""))
                cmd2.Parameters.AddWithValue("@logouttime", If(logouttime, ""))
                cmd2.Parameters.AddWithValue("@ddate", If(ddate, ""))
                cmd2.Parameters.AddWithValue("@Action", If(Action, ""))
                cmd2.Parameters.AddWithValue("@access_code", If(access_code, ""))
                cmd2.Parameters.AddWithValue("@module_name", If(module_name, ""))
                cmd2.Parameters.AddWithValue("@module_description", If(module_description, ""))
                cmd2.Parameters.AddWithValue("@access_level", If(access_level, ""))
                ' The local copy records only the current ucn value as its internet tag.
                cmd2.Parameters.AddWithValue("@internet", ucn.Text)
                dr2 = cmd2.ExecuteReader

                cmd2.CommandTimeout = 0
                cn2.Dispose()

                'i update here
                Dim cn3 As SqlConnection
                ' A new connection is needed because cn is still busy with the open reader dr, and
                ' a connection cannot run another command while its reader is open unless multiple
                ' active result sets are enabled.
                cn3 = New SqlConnection(connection_setting("sql.example/central_db"))
                cn3.Open()

                Dim sql3 As String
                Dim cmd3 As SqlCommand
                ' Updating by sn changes only the row just copied.
                sql3 = "update password set internet=@internet where sn =@sn "
                cmd3 = New SqlCommand(sql3, cn3)
                ' Appends ucn.Text as a new token. For example, internet "PC1" with ucn "PC2"
                ' gives "PC1 PC2". A Nothing internet gives " PC2", which the space-wrapped LIKE
                ' still matches as a token, so the row is excluded from later selects.
                cmd3.Parameters.AddWithValue("@internet", internet & " " & ucn.Text)
                ' If cmsnluser2 is Nothing, the update targets sn = '' and changes nothing unless
                ' such a row exists.
                cmd3.Parameters.AddWithValue("@sn", If(cmsnluser2, ""))
                cmd3.ExecuteNonQuery()
                cmd3.CommandTimeout = 0
                cn3.Dispose()

            End While
            cn.Dispose()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Each time Upload_user finishes it is started again at once, which keeps the worker running
    ''' in a continuous cycle. An exception from RunWorkerAsync, such as the worker still being
    ''' busy, is discarded.
    ''' </summary>
    Private Sub Upload_user_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Upload_user.RunWorkerCompleted

        Try
            Upload_user.RunWorkerAsync()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Walks the arcadiaclient rows of the current company in the central database. For each row
    ''' whose internet list lacks ucn.Text, it hands the row's sn to downloading_user_main through
    ''' the snluser field. Rows with a NULL internet are skipped, and so is every row when ucn.Text
    ''' is empty.
    ''' </summary>
    Sub downloading_user()
        Try


            Dim cn As SqlConnection
            cn = New SqlConnection(connection_setting("sql.example/central_db"))
            cn.Open()

            Dim sql As String
            Dim cmd As SqlCommand
            Dim dr As SqlDataReader

            sql = "select * from arcadiaclient where companyxid =@companyxid "

            cmd = New SqlCommand(sql, cn)
            cmd.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            dr = cmd.ExecuteReader

            While (dr.Read = True)

                ' snluser is set before the internet test, so it ends up holding the sn of the
                ' last row read even when that row is skipped. A NULL sn leaves the previous value
                ' in place.
                If IsDBNull(dr.Item("sn")) Then

                Else
                    snluser = dr("sn")
                End If

                If IsDBNull(dr.Item("internet")) Then

                Else
                    Dim varinternet As String
                    varinternet = dr("internet")
                    ' The test uses the same whole-token rule as the SQL in download_user_sub.
                    ' With varinternet "A B" and ucn "B", " A B " contains " B ", so nothing
                    ' happens. With ucn "C", InStr returns 0 and the row is downloaded.
                    If InStr(" " & varinternet & " ", " " & ucn.Text & " ") > 0 OrElse ucn.Text = "" Then
                    Else
                        ' downloading_user_main runs synchronously while dr is open on cn. It
                        ' opens its own connections, so it does not clash with this reader.
                        downloading_user_main()

                    End If
                End If

            End While
            cn.Dispose()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Copies the central password row whose sn equals snluser into the local database, then
    ''' appends ucn.Text to that central row's internet list. It shares its fields with
    ''' download_user_sub, so the two must not run at the same time without care. Any exception ends
    ''' the method silently through the empty Catch.
    ''' </summary>
    Sub downloading_user_main()
        Try

            Dim cn As SqlConnection
            cn = New SqlConnection(connection_setting("sql.example/central_db"))
            cn.Open()

            Dim sql As String
            Dim cmd As SqlCommand
            Dim dr As SqlDataReader

            sql = "select * from password where sn =@sn"

            cmd = New SqlCommand(sql, cn)
            ' snluser comes from arcadiaclient.sn in downloading_user, and it is matched here
            ' against password.sn. At most the rows with that sn are processed.
            cmd.Parameters.AddWithValue("@sn", If(snluser, ""))
            dr = cmd.ExecuteReader

            While (dr.Read = True)

                ' sn2 carries the central key into the local row through the sn2 column of the
                ' insert below.
                If IsDBNull(dr.Item("sn")) Then
                    sn2 = Nothing
                Else
                    sn2 = dr("sn")
                End If


                ' A NULL companyxid keeps the earlier varcompanyxid2. The following delete and
                ' insert then use that earlier company id.
                If IsDBNull(dr.Item("companyxid")) Then

                Else
                    varcompanyxid2 = dr("companyxid")
                End If

                If IsDBNull(dr.Item("companyx")) Then
                    companyx = Nothing
                Else
                    companyx = dr("companyx")
                End If
                If IsDBNull(dr.Item("companyxgroup")) Then
                    companyxgroup = Nothing
                Else
                    companyxgroup = dr("companyxgroup")
                End If
                If IsDBNull(dr.Item("access")) Then
                    access = Nothing
                Else
                    access = dr("access")
                End If
                If IsDBNull(dr.Item("access_type")) Then
                    access_type = Nothing
                Else
                    access_type = dr("access_type")
                End If
                If IsDBNull(dr.Item("transaction_description")) Then
                    transaction_description = Nothing
                Else
                    transaction_description = dr("transaction_description")
                End If
                If IsDBNull(dr.Item("transaction_page")) Then
                    transaction_page = Nothing
                Else
                    transaction_page = dr("transaction_page")
                End If
                If IsDBNull(dr.Item("sub_module")) Then
                    sub_module = Nothing
                Else
                    sub_module = dr("sub_module")
                End If
                If IsDBNull(dr.Item("last_module")) Then
                    last_module = Nothing
                Else
                    last_module = dr("last_module")
                End If
                If IsDBNull(dr.Item("select_company")) Then
                    select_company = Nothing
                Else
                    select_company = dr("select_company")
                End If
                If IsDBNull(dr.Item("fileno")) Then
                    fileno = Nothing
                Else
                    fileno = dr("fileno")
                End If
                If IsDBNull(dr.Item("username")) Then
                    username = Nothing
                Else
                    username = dr("username")
                End If
                ' As in download_user_sub, the password passes through the password control's
                ' Text, with NULL turned into "".
                If IsDBNull(dr.Item("password")) Then
                    password.Text = ""
                Else
                    password.Text = dr("password")
                End If
                If IsDBNull(dr.Item("Type")) Then
                    [Type] = Nothing
                Else
                    [Type] = dr("Type")
                End If
                If IsDBNull(dr.Item("moudle")) Then
                    moudle = Nothing
                Else
                    moudle = dr("moudle")
                End If
                If IsDBNull(dr.Item("keyid")) Then
                    keyid = Nothing
                Else
                    keyid = dr("keyid")
                End If
                If IsDBNull(dr.Item("keyname")) Then
                    keyname = Nothing
                Else
                    keyname = dr("keyname")
                End If
                If IsDBNull(dr.Item("logintime")) Then
                    logintime = Nothing
                Else
                    logintime = dr("logintime")
                End If
                If IsDBNull(dr.Item("logouttime")) Then
                    logouttime = Nothing
                Else
                    logouttime = dr("logouttime")
                End If
                If IsDBNull(dr.Item("ddate")) Then
                    ddate = Nothing
                Else
                    ddate = dr("ddate")
                End If
                If IsDBNull(dr.Item("Action")) Then
                    Action = Nothing
                Else
                    Action = dr("Action")
                End If
                If IsDBNull(dr.Item("access_code")) Then
                    access_code = Nothing
                Else
                    access_code = dr("access_code")
                End If
                If IsDBNull(dr.Item("module_name")) Then
                    module_name = Nothing
                Else
                    module_name = dr("module_name")
                End If
                If IsDBNull(dr.Item("module_description")) Then
                    module_description = Nothing
                Else
                    module_description = dr("module_description")
                End If
                If IsDBNull(dr.Item("access_level")) Then
                    access_level = Nothing
                Else
                    access_level = dr("access_level")
                End If
                If IsDBNull(dr.Item("internet")) Then
                    internet = Nothing
                Else
                    internet = dr("internet")
                End If

                ' The delete key here is only companyxid plus username, wider than in
                ' download_user_sub. Every local row of that user in that company is removed
                ' before the single insert.
                Dim cn1 As SqlConnection
                cn1 = New SqlConnection(Class1.strconnection)
                cn1.Open()

                Dim sql1 As String
                Dim cmd1 As SqlCommand
                sql1 = "delete from password where companyxid =@companyxid and username =@username "
                cmd1 = New SqlCommand(sql1, cn1)
                cmd1.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cmd1.Parameters.AddWithValue("@username", If(username, ""))
                cmd1.ExecuteNonQuery()
                cmd1.CommandTimeout = 0
                cn1.Dispose()

                Dim cn2 As SqlConnection
                cn2 = New SqlConnection(Class1.strconnection)
                cn2.Open()
                Dim sql2 As String
                Dim cmd2 As SqlCommand
                Dim dr2 As SqlDataReader
                ' Unlike download_user_sub, this insert fills sn2 so the local row keeps a
                ' reference to its central sn.
                sql2 = "insert into password (sn2,companyxid,companyx,companyxgroup,access,access_type,transaction_description,transaction_page,sub_module,last_module,select_company,fileno,username,password,Type,moudle,keyid,keyname,logintime,logouttime,ddate,Action,access_code,module_name,module_description,access_level,internet) values (@sn2,@companyxid,@companyx,@companyxgroup,@access,@access_type,@transaction_description,@transaction_page,@sub_module,@last_module,@select_company,@fileno,@username,@password,@Type,@moudle,@keyid,@keyname,@logintime,@logouttime,@ddate,@Action,@access_code,@module_name,@module_description,@access_level,@internet)"
                cmd2 = New SqlCommand(sql2, cn2)
                cmd2.Parameters.AddWithValue("@sn2", If(sn2, ""))
                cmd2.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cmd2.Parameters.AddWithValue("@companyx", If(companyx, ""))
                cmd2.Parameters.AddWithValue("@companyxgroup", If(companyxgroup, ""))
                cmd2.Parameters.AddWithValue("@access", If(access, ""))
                cmd2.Parameters.AddWithValue("@access_type", If(access_type, ""))
                cmd2.Parameters.AddWithValue("@transaction_description", If(transaction_description, ""))
                cmd2.Parameters.AddWithValue("@transaction_page", If(transaction_page, ""))
                cmd2.Parameters.AddWithValue("@sub_module", If(sub_module, ""))
                cmd2.Parameters.AddWithValue("@last_module", If(last_module, ""))
                cmd2.Parameters.AddWithValue("@select_company", If(select_company, ""))
                cmd2.Parameters.AddWithValue("@fileno", If(fileno, ""))
                cmd2.Parameters.AddWithValue("@username", If(username, ""))
                cmd2.Parameters.AddWithValue("@password", password.Text)
                cmd2.Parameters.AddWithValue("@Type", If([Type], ""))
                cmd2.Parameters.AddWithValue("@moudle", If(moudle, ""))
                cmd2.Parameters.AddWithValue("@keyid", If(keyid, ""))
                cmd2.Parameters.AddWithValue("@keyname", If(keyname, ""))
                cmd2.Parameters.AddWithValue("@logintime", If(logintime, ""))
                cmd2.Parameters.AddWithValue("@logouttime", If(logouttime, ""))
                cmd2.Parameters.AddWithValue("@ddate", If(ddate, ""))
                cmd2.Parameters.AddWithValue("@Action", If(Action, ""))
                cmd2.Parameters.AddWithValue("@access_code", If(access_code, ""))
                cmd2.Parameters.AddWithValue("@module_name", If(module_name, ""))
                cmd2.Parameters.AddWithValue("@module_description", If(module_description, ""))
                cmd2.Parameters.AddWithValue("@access_level", If(access_level, ""))
                ' The local copy is tagged with the current ucn value only, not the central list.
                cmd2.Parameters.AddWithValue("@internet", ucn.Text)
                dr2 = cmd2.ExecuteReader

                cmd2.CommandTimeout = 0
                cn2.Dispose()

                'i update here
                Dim cn3 As SqlConnection
                cn3 = New SqlConnection(connection_setting("sql.example/central_db"))
                cn3.Open()

                Dim sql3 As String
                Dim cmd3 As SqlCommand
                Dim dr3 As SqlDataReader
                ' Re-reads the central row by snluser on a third connection, since cn is still
                ' held by the reader dr.
                sql3 = "select * from password  where sn =@sn "

                cmd3 = New SqlCommand(sql3, cn3)
                cmd3.Parameters.AddWithValue("@sn", If(snluser, ""))
                dr3 = cmd3.ExecuteReader

                ' If no central row has this sn, the internet list is left unchanged.
                If dr3.Read Then

                    ' varinternet here is a form-level field, not the local variable declared in
                    ' downloading_user.
                    varinternet = dr3("internet")


                    Dim cn4 As SqlConnection
                    cn4 = New SqlConnection(connection_setting("sql.example/central_db"))
                    cn4.Open()

                    Dim sql4 As String
                    Dim cmd4 As SqlCommand
                    sql4 = "update password set internet=@internet where sn =@sn "
                    cmd4 = New SqlCommand(sql4, cn4)
                    ' Appends the token in the same way as download_user_sub. For example, "PC1"
                    ' plus ucn "PC3" gives "PC1 PC3". The change is written to password.internet,
                    ' while downloading_user tests arcadiaclient.internet.
                    cmd4.Parameters.AddWithValue("@internet", varinternet & " " & ucn.Text)
                    cmd4.Parameters.AddWithValue("@sn", If(snluser, ""))
                    cmd4.ExecuteNonQuery()
                    cmd4.CommandTimeout = 0
                    cn4.Dispose()
                End If
                cn3.Dispose()

            End While

            cn.Dispose()
            cn.Dispose()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' On the local database, fills in a missing glcode for the current company. It reads the first
    ''' account_glcode2 row, and only if that row's glcode is NULL or empty does it take
    ''' account_glcode's value plus one. The method does nothing when account_glcode2 has no row,
    ''' already has a glcode, or account_glcode has no row. Errors are discarded by the empty Catch.
    ''' </summary>
    Private Sub glcode_update_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles glcode_update.DoWork
        Try
            ' Turns off the Windows Forms check that throws when controls are touched from a
            ' thread other than the one that created them. This code runs on the BackgroundWorker
            ' thread.
            CheckForIllegalCrossThreadCalls = False

            Dim cn As SqlConnection
            cn = New SqlConnection(Class1.strconnection)
            cn.Open()

            Dim sql As String
            Dim cmd As SqlCommand
            Dim dr As SqlDataReader

            sql = "select * from account_glcode2 where companyxid =@companyxid"
            cmd = New SqlCommand(sql, cn)
            cmd.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            dr = cmd.ExecuteReader

            ' Only the first returned row is examined, even if several rows share the company id.
            If dr.Read Then

                If IsDBNull(dr.Item("glcode")) Then
                    ' A NULL glcode is normalised to "", so the test below treats NULL and empty
                    ' the same.
                    varglcode = ""
                Else
                    varglcode = dr("glcode")
                End If


                If varglcode = "" Then

                    '2. dont have glcode
                    'get glcode
                    Dim cn1 As SqlConnection
                    cn1 = New SqlConnection(Class1.strconnection)
                    cn1.Open()

                    Dim sql1 As String
                    Dim cmd1 As SqlCommand
                    Dim dr1 As SqlDataReader

                    sql1 = "select * from account_glcode where companyxid =@companyxid"
                    cmd1 = New SqlCommand(sql1, cn1)
                    cmd1.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                    dr1 = cmd1.ExecuteReader

                    ' The next number is derived from account_glcode, not from account_glcode2.
                    If dr1.Read Then
                        If IsDBNull(dr1.Item("glcode")) Then
                            ' A NULL source glcode counts as 0, so the first code assigned becomes
                            ' 1.
                            varglcode1 = 0
                        Else
                            varglcode1 = dr1("glcode")
                        End If

                        ' For example, a stored glcode of 41 becomes 42, and 42 is written to
                        ' every account_glcode2 row of this company. account_glcode itself is not
                        ' changed here.
                        varglcode1 += 1

                        'update glcode to sto and record
                        Dim cn2 As SqlConnection
                        cn2 = New SqlConnection(Class1.strconnection)
                        cn2.Open()

                        Dim sql2 As String
                        Dim cmd2 As SqlCommand

                        ' The WHERE clause uses only companyxid, so all account_glcode2 rows of
                        ' the company receive the same value.
                        sql2 = "update account_glcode2 Set glcode=@glcode where companyxid =@companyxid"
                        cmd2 = New SqlCommand(sql2, cn2)
                        cmd2.Parameters.AddWithValue("@glcode", If(varglcode1, ""))
                        cmd2.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                        cmd2.ExecuteNonQuery()

                        cmd2.CommandTimeout = 0

                        cn2.Dispose()
                    End If
                    cn1.Dispose()
                End If
            End If
            cn.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Restarts glcode_update as soon as it completes, so the glcode check repeats continuously in
    ''' the background. Start failures are discarded.
    ''' </summary>
    Private Sub glcode_update_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles glcode_update.RunWorkerCompleted
        Try
            glcode_update.RunWorkerAsync()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub ToolStripLabel4_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripLabel4.Click

    End Sub

    Private Sub Button3_Click_1(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        warning_panel.Visible = False

    End Sub

    ''' <summary>
    ''' Minimises the main window from the tool strip label.
    ''' </summary>
    Private Sub ToolStripLabel5_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripLabel5.Click
        Me.WindowState = FormWindowState.Minimized

    End Sub

    ''' <summary>
    ''' Empties the local arcadia_acct_invoice3 table after a master-password gate. subforpassword
    ''' shows the password panel, and the truncate runs only if the panel was hidden again, which
    ''' happens only when master_password already matches the stored master password. On a first
    ''' click with an empty box, the panel stays up and the method returns. After the user types the
    ''' password, clicking the menu item again performs the truncate.
    ''' </summary>
    Private Sub DeleteAllSalesRecordOnThisPCToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteAllSalesRecordOnThisPCToolStripMenuItem.Click
        Try

            subforpassword()

            If password_panel.Visible = True Then
                Exit Sub
            Else

                Dim cn As SqlConnection
                cn = New SqlConnection(Class1.strconnection)
                cn.Open()

                Dim sql As String
                Dim cmd As SqlCommand
                ' TRUNCATE removes every row of the table without a WHERE filter, for all
                ' companies on this PC.
                sql = "truncate table  arcadia_acct_invoice3"
                cmd = New SqlCommand(sql, cn)
                cmd.ExecuteNonQuery()
                cmd.CommandTimeout = 0
                cn.Dispose()
                ' The message appears only after the truncate returns without an exception. A
                ' failure is swallowed with no message.
                MsgBox("done")
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Puts the delete-sales menu item back in its normal state, with enabled, black text and the
    ''' default caption. This covers any state a running delete might have set.
    ''' </summary>
    Private Sub delete_sales_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)


        DeleteAllSalesRecordOnThisPCToolStripMenuItem.Enabled = True

        DeleteAllSalesRecordOnThisPCToolStripMenuItem.ForeColor = Color.Black
        DeleteAllSalesRecordOnThisPCToolStripMenuItem.Text = "Delete all sales on this PC"

    End Sub
    Private Sub delete_inventory_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
    End Sub


    ''' <summary>
    ''' Once the user types in master_password, pressing Enter clicks Button9, which checks the
    ''' password.
    ''' </summary>
    Private Sub master_password_TextChanged(sender As System.Object, e As System.EventArgs) Handles master_password.TextChanged

        Me.AcceptButton = Me.Button9

    End Sub

    ''' <summary>
    ''' Brings the password panel up where it can be seen (its parents too), then hides it only when
    ''' master_password holds the master password. The callers give up while it stays visible.
    ''' </summary>
    Sub subforpassword()
        ' Setting the visibility of the containers as well as password_panel makes sure the panel
        ' actually appears, since a child control is not shown while any parent is hidden.
        set_file.Visible = True
        Panel12.Visible = True
        password_panel.Visible = True
        ' The check reuses whatever is already in master_password. A correct value typed earlier
        ' lets later guarded actions pass without showing the panel to the user again.
        If master_password.Text = setting("master_password") Then
            password_panel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Hides the password panel only when master_password matches setting("master_password"), and
    ''' otherwise prompts again. It does not rerun the action that asked for the password, so the
    ''' user has to trigger that action again.
    ''' </summary>
    Private Sub Button9_Click(sender As System.Object, e As System.EventArgs) Handles Button9.Click
        If master_password.Text = setting("master_password") Then
            password_panel.Visible = False
        Else
            MsgBox("Please enter password")
        End If
    End Sub
End Class
