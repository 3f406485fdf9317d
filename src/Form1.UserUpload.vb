' Copies rows between two SQL Server databases: the local one reached through Class1.strconnection
' and the remote one opened with connection_setting("sql.example/appdb"). Both upload routines
' read local rows flagged as pending. They delete remote rows sharing the same companyxid,
' transaction_description and username, insert a fresh copy, then mark the local row 'done' by sn.
' The download routine runs the same delete and insert in the other direction and tags each remote
' row with the ucn text. Row values pass between steps through form-level fields overwritten on
' each row, and an empty Catch in every routine ends it silently on the first exception.
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Pushes pending rows of the local password table for company varcompanyxid2_user to the
    ''' remote password table, one row at a time, and marks each one as sent. A row is pending while
    ''' its internet column is NULL or 'update'. Setting it to 'done' at the end of the loop body is
    ''' what keeps a row from being sent twice. Rows go out with access_level and internet taken
    ''' from varucn and ucn.Text, not from the local row.
    ''' </summary>
    Sub upload_user_sub()
        ' Any exception jumps to the empty Catch and ends the routine. Rows already finished stay
        ' sent and marked. If the failure falls between the remote delete and the remote insert,
        ' that remote row is gone while the local row stays pending, so a later run sends it
        ' again.
        Try
            '------------------------------------------------------------------------
            'UPLOAD ACCESS_CONTROL SUB MODULE INTO dbo.password
            '------------------------------------------------------------------------

            Dim cn2 As SqlConnection
            Dim sqlcmd2 As SqlCommand
            Dim sqlreader2 As SqlDataReader

            ' cn2 stays open for the whole loop because the reader streams rows from it. Every
            ' other statement in the loop therefore opens its own connection, since a
            ' SqlConnection with an open reader cannot run another command unless multiple active
            ' result sets are enabled.
            cn2 = New SqlConnection(Class1.strconnection)
            cn2.Open()
            ' Rows marked 'done', or holding any other internet value, are left out; only NULL and
            ' 'update' count as pending.
            Dim str2 As String = "select * from password where companyxid =@companyxid and (internet is null OR internet ='update') "
            sqlcmd2 = New SqlCommand(str2, cn2)
            ' With varcompanyxid2_user set to Nothing, the filter value is an empty string, so
            ' only rows whose companyxid is empty come back.
            sqlcmd2.Parameters.AddWithValue("@companyxid", If(varcompanyxid2_user, ""))
            sqlreader2 = sqlcmd2.ExecuteReader
            ' Read advances one row per pass. Each pass finishes the remote delete, the remote
            ' insert and the local mark for that row before the next row is read.
            While sqlreader2.Read


                ' A NULL column sets the field to Nothing, so no value of the previous row is
                ' carried over. The If(x, "") calls below turn Nothing into an empty string.
                If IsDBNull(sqlreader2("sn")) Then
                    cpsn2 = Nothing
                Else
                    cpsn2 = sqlreader2("sn")
                End If

                ' A NULL here leaves varcompanyxid2_user as it was. Since the WHERE clause matched
                ' this column against that field, every row reaching the loop carries a non-NULL
                ' value, and the delete and insert below use it as the company key.
                If IsDBNull(sqlreader2("companyxid")) Then

                Else
                    varcompanyxid2_user = sqlreader2("companyxid")
                End If

                If IsDBNull(sqlreader2("companyx")) Then
                    companyx = Nothing
                Else
                    companyx = sqlreader2("companyx")
                End If

                If IsDBNull(sqlreader2("companyxgroup")) Then
                    companyxgroup = Nothing
                Else
                    companyxgroup = sqlreader2("companyxgroup")
                End If

                If IsDBNull(sqlreader2("access")) Then
                    access = Nothing
                Else
                    access = sqlreader2("access")
                End If

                If IsDBNull(sqlreader2("access_type")) Then
                    access_type = Nothing
                Else
                    access_type = sqlreader2("access_type")
                End If

                If IsDBNull(sqlreader2("transaction_description")) Then
                    transaction_description = Nothing
                Else
                    transaction_description = sqlreader2("transaction_description")
                End If


                If IsDBNull(sqlreader2("transaction_page")) Then
                    transaction_page = Nothing
                Else
                    transaction_page = sqlreader2("transaction_page")
                End If

                If IsDBNull(sqlreader2("sub_module")) Then
                    sub_module = Nothing
                Else
                    sub_module = sqlreader2("sub_module")
                End If


                If IsDBNull(sqlreader2("last_module")) Then
                    last_module = Nothing
                Else
                    last_module = sqlreader2("last_module")
                End If


                If IsDBNull(sqlreader2("select_company")) Then
                    select_company = Nothing
                Else
                    select_company = sqlreader2("select_company")
                End If


                If IsDBNull(sqlreader2("fileno")) Then
                    fileno = Nothing
                Else
                    fileno = sqlreader2("fileno")
                End If


                If IsDBNull(sqlreader2("username")) Then
                    username = Nothing
                Else
                    username = sqlreader2("username")
                End If

                If IsDBNull(sqlreader2("password")) Then
                    ' The password is held in password.Text rather than a field, so each row
                    ' replaces that text. A NULL shows as an empty string and is sent as one.
                    password.Text = ""
                Else
                    password.Text = sqlreader2("password")
                End If

                If IsDBNull(sqlreader2("Type")) Then
                    Type = Nothing
                Else
                    Type = sqlreader2("Type")
                End If

                If IsDBNull(sqlreader2("moudle")) Then
                    moudle = Nothing
                Else
                    moudle = sqlreader2("moudle")
                End If

                If IsDBNull(sqlreader2("keyid")) Then
                    keyid = Nothing
                Else
                    keyid = sqlreader2("keyid")
                End If

                If IsDBNull(sqlreader2("keyname")) Then
                    keyname = Nothing
                Else
                    keyname = sqlreader2("keyname")
                End If

                If IsDBNull(sqlreader2("logintime")) Then
                    logintime = Nothing
                Else
                    logintime = sqlreader2("logintime")
                End If

                If IsDBNull(sqlreader2("logouttime")) Then
                    logouttime = Nothing
                Else
                    logouttime = sqlreader2("logouttime")
                End If

                If IsDBNull(sqlreader2("ddate")) Then
                    ddate = Nothing
                Else
                    ddate = sqlreader2("ddate")
                End If

                If IsDBNull(sqlreader2("Action")) Then
                    Action = Nothing
                Else
                    Action = sqlreader2("Action")
                End If

                If IsDBNull(sqlreader2("access_code")) Then
                    access_code = Nothing
                Else
                    access_code = sqlreader2("access_code")
                End If

                If IsDBNull(sqlreader2("module_name")) Then
                    module_name = Nothing
                Else
                    module_name = sqlreader2("module_name")
                End If

                If IsDBNull(sqlreader2("module_description")) Then
                    module_description = Nothing
                Else
                    module_description = sqlreader2("module_description")
                End If

                If IsDBNull(sqlreader2("access_level")) Then
                    access_level = Nothing
                Else
                    access_level = sqlreader2("access_level")
                End If

                If IsDBNull(sqlreader2("internet")) Then
                    internet = Nothing
                Else
                    internet = sqlreader2("internet")
                End If



                'push to my sql
                Dim cn3 As SqlConnection = New SqlConnection(connection_setting("sql.example/appdb"))
                ' Each remote statement gets a new connection that is disposed right after, so
                ' every row opens three connections besides the one holding the reader.
                cn3.Open()
                ' Deleting before inserting leaves one remote row per companyxid,
                ' transaction_description and username once this row is sent, even if several
                ' matched before. Keys are compared after Nothing becomes an empty string, so a
                ' local row with a NULL username replaces remote rows whose username is empty.
                Dim str3 As String = "delete from password where companyxid =@companyxid and transaction_description =@transaction_description and username =@username "
                Dim cmd3 As SqlCommand = New SqlCommand(str3, cn3)
                cmd3.Parameters.AddWithValue("@companyxid", If(varcompanyxid2_user, ""))
                cmd3.Parameters.AddWithValue("@transaction_description", If(transaction_description, ""))
                cmd3.Parameters.AddWithValue("@username", If(username, ""))
                cmd3.ExecuteNonQuery()
                cmd3.CommandTimeout = 0
                cn3.Dispose()
                '-------------
                Dim cn31 As SqlConnection = New SqlConnection(connection_setting("sql.example/appdb"))
                ' The insert copies the local row's columns one to one. sn is not in the column
                ' list, so the local sn is not carried over.
                cn31.Open()
                Dim str31 As String = "insert into password (companyxid,companyx,companyxgroup,access,access_type,transaction_description,transaction_page,sub_module,last_module,select_company,fileno,username,password,Type,moudle,keyid,keyname,logintime,logouttime,ddate,Action,access_code,module_name,module_description,access_level,internet) values (@companyxid,@companyx,@companyxgroup,@access,@access_type,@transaction_description,@transaction_page,@sub_module,@last_module,@select_company,@fileno,@username,@password,@Type,@moudle,@keyid,@keyname,@logintime,@logouttime,@ddate,@Action,@access_code,@module_name,@module_description,@access_level,@internet)"
                Dim cmd31 As SqlCommand = New SqlCommand(str31, cn31)
                cmd31.Parameters.AddWithValue("@companyxid", If(varcompanyxid2_user, ""))
                cmd31.Parameters.AddWithValue("@companyx", If(companyx, ""))
                cmd31.Parameters.AddWithValue("@companyxgroup", If(companyxgroup, ""))
                cmd31.Parameters.AddWithValue("@access", If(access, ""))
                cmd31.Parameters.AddWithValue("@access_type", If(access_type, ""))
                cmd31.Parameters.AddWithValue("@transaction_description", If(transaction_description, ""))
                cmd31.Parameters.AddWithValue("@transaction_page", If(transaction_page, ""))
                cmd31.Parameters.AddWithValue("@sub_module", If(sub_module, ""))
                cmd31.Parameters.AddWithValue("@last_module", If(last_module, ""))
                cmd31.Parameters.AddWithValue("@select_company", If(select_company, ""))
                cmd31.Parameters.AddWithValue("@fileno", If(fileno, ""))
                cmd31.Parameters.AddWithValue("@username", If(username, ""))
                cmd31.Parameters.AddWithValue("@password", If(password.Text, ""))
                cmd31.Parameters.AddWithValue("@Type", If(Type, ""))
                cmd31.Parameters.AddWithValue("@moudle", If(moudle, ""))
                cmd31.Parameters.AddWithValue("@keyid", If(keyid, ""))
                cmd31.Parameters.AddWithValue("@keyname", If(keyname, ""))
                cmd31.Parameters.AddWithValue("@logintime", If(logintime, ""))
                cmd31.Parameters.AddWithValue("@logouttime", If(logouttime, ""))
                cmd31.Parameters.AddWithValue("@ddate", If(ddate, ""))
                cmd31.Parameters.AddWithValue("@Action", If(Action, ""))
                cmd31.Parameters.AddWithValue("@access_code", If(access_code, ""))
                cmd31.Parameters.AddWithValue("@module_name", If(module_name, ""))
                cmd31.Parameters.AddWithValue("@module_description", If(module_description, ""))
                ' access_level and internet take varucn and ucn.Text instead of the values just
                ' read, so every row sent in one run carries the same pair.
                cmd31.Parameters.AddWithValue("@access_level", If(varucn, ""))
                cmd31.Parameters.AddWithValue("@internet", If(ucn.Text, ""))
                Dim dr2 As SqlDataReader
                ' The insert is run through ExecuteReader; disposing cn31 next closes the
                ' connection, and the reader with it.
                dr2 = cmd31.ExecuteReader
                cmd31.CommandTimeout = 0
                cn31.Dispose()
                '-------------
                Dim cn32 As SqlConnection
                Dim sqlcmd32 As SqlCommand
                Dim sqlreader32 As SqlDataReader
                ' The 'done' mark goes to the local table through Class1.strconnection, on a
                ' connection separate from cn2, whose reader is still open.
                cn32 = New SqlConnection(Class1.strconnection)
                cn32.Open()
                ' Marking comes last, after the remote delete and insert, so a row is flagged only
                ' once its copy exists remotely. With sn 7, only that row changes, and the next
                ' run's select no longer returns it.
                Dim str32 As String = "update password Set internet='done' where sn =@sn"
                sqlcmd32 = New SqlCommand(str32, cn32)
                sqlcmd32.Parameters.AddWithValue("@sn", If(cpsn2, ""))
                sqlcmd32.ExecuteNonQuery()
                sqlcmd32.CommandTimeout = 0
                cn32.Dispose()

            End While
            ' Reached only when the loop ends without an exception.
            cn2.Dispose()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Copies remote access_control_review rows for company varcompanyxid2 into the local table,
    ''' replacing matching local rows, and then stamps each remote row's access_level.
    ''' </summary>
    Sub download_access_control_review()
        ' As in upload_user_sub, the empty Catch ends the routine on the first exception. If a
        ' row's local delete ran but its insert failed, the row is gone locally, while the remote
        ' row, not yet tagged, is picked up again on the next download.
        Try
            Dim cn3 As SqlConnection
            Dim sqlcmd3 As SqlCommand
            Dim sqlreader3 As SqlDataReader
            ' The reader runs against the remote database. The local writes and the remote tag
            ' each open their own connection because cn3 is busy with the reader until the loop
            ' ends.
            cn3 = New SqlConnection(connection_setting("sql.example/appdb"))
            cn3.Open()
            ' This picks remote review rows whose access_level does not hold the ucn text as one of
            ' its space-separated words, plus rows with no access_level. With ucn "B2", a row
            ' holding "A1 B2" is skipped and rows holding "A1" or "A1 B22" are copied. With ucn
            ' empty only NULL access_level rows come back.
            Dim str3 As String = "select * from access_control_review where companyxid =@companyxid and  ((' ' + access_level + ' ' NOT LIKE '% ' + @ucn + ' %' AND @ucn <> '') OR access_level IS NULL)"
            sqlcmd3 = New SqlCommand(str3, cn3)
            ' This routine and upload_access_control_review filter by varcompanyxid2, not by the
            ' varcompanyxid2_user that upload_user_sub uses.
            sqlcmd3.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            sqlcmd3.Parameters.AddWithValue("@ucn", If(ucn.Text, ""))
            sqlreader3 = sqlcmd3.ExecuteReader
            ' Each pass copies one remote row into the local table and then tags that remote row,
            ' in that order.
            While sqlreader3.Read
                ' A NULL column sets the field to Nothing here too, and Nothing becomes an empty
                ' string in the insert.
                If IsDBNull(sqlreader3("sn")) Then
                    ac_sn = Nothing
                Else
                    ac_sn = sqlreader3("sn")
                End If

                If IsDBNull(sqlreader3("companyxid")) Then
                    ac_companyxid = Nothing
                Else
                    ac_companyxid = sqlreader3("companyxid")
                End If

                If IsDBNull(sqlreader3("companyx")) Then
                    ac_companyx = Nothing
                Else
                    ac_companyx = sqlreader3("companyx")
                End If

                If IsDBNull(sqlreader3("companyxgroup")) Then
                    ac_companyxgroup = Nothing
                Else
                    ac_companyxgroup = sqlreader3("companyxgroup")
                End If

                If IsDBNull(sqlreader3("access")) Then
                    ac_access = Nothing
                Else
                    ac_access = sqlreader3("access")
                End If

                If IsDBNull(sqlreader3("select_company")) Then
                    ac_select_company = Nothing
                Else
                    ac_select_company = sqlreader3("select_company")
                End If

                If IsDBNull(sqlreader3("select_user")) Then
                    ac_select_user = Nothing
                Else
                    ac_select_user = sqlreader3("select_user")
                End If


                If IsDBNull(sqlreader3("access_type")) Then
                    ac_access_type = Nothing
                Else
                    ac_access_type = sqlreader3("access_type")
                End If

                ' ac_access_level keeps the remote value. The local insert writes 'done' instead
                ' of it, and the tag at the end appends the ucn text to it.
                If IsDBNull(sqlreader3("access_level")) Then
                    ac_access_level = Nothing
                Else
                    ac_access_level = sqlreader3("access_level")
                End If


                If IsDBNull(sqlreader3("access_code")) Then
                    ac_access_code = Nothing
                Else
                    ac_access_code = sqlreader3("access_code")
                End If

                If IsDBNull(sqlreader3("module_name")) Then
                    ac_module_name = Nothing
                Else
                    ac_module_name = sqlreader3("module_name")
                End If

                If IsDBNull(sqlreader3("transaction_description")) Then
                    ac_transaction_description = Nothing
                Else
                    ac_transaction_description = sqlreader3("transaction_description")
                End If

                If IsDBNull(sqlreader3("transaction_page")) Then
                    ac_transaction_page = Nothing
                Else
                    ac_transaction_page = sqlreader3("transaction_page")
                End If

                If IsDBNull(sqlreader3("sub_module")) Then
                    ac_sub_module = Nothing
                Else
                    ac_sub_module = sqlreader3("sub_module")
                End If

                'download
                '-------------
                Dim cn31 As SqlConnection = New SqlConnection(Class1.strconnection)
                ' On the local side, delete then insert, keyed on the same three columns the
                ' uploads use, so a downloaded row replaces the local copy instead of adding a
                ' second one.
                cn31.Open()
                Dim str31 As String = "delete from access_control_review where companyxid =@companyxid and transaction_description =@transaction_description and username =@username "
                Dim cmd31 As SqlCommand = New SqlCommand(str31, cn31)
                cmd31.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cmd31.Parameters.AddWithValue("@transaction_description", If(ac_transaction_description, ""))
                ' username goes straight from the reader, not through a field, so a NULL username
                ' is sent as a database NULL. Under SQL Server's default ANSI null handling,
                ' username = NULL matches no row, so nothing is deleted, while the insert stores
                ' NULL.
                cmd31.Parameters.AddWithValue("@username", sqlreader3("username"))
                cmd31.ExecuteNonQuery()
                cmd31.CommandTimeout = 0
                cn31.Dispose()
                Dim cn311 As SqlConnection = New SqlConnection(Class1.strconnection)
                cn311.Open()
                ' The local copy's access_level is written as the literal 'done', so
                ' upload_access_control_review, which selects only NULL or 'update', never sends
                ' this row back.
                Dim str311 As String = "insert into access_control_review (companyxid, companyx, companyxgroup, access, select_company, select_user, username, access_type, access_level, access_code, module_name, transaction_description, transaction_page, sub_module) values (@companyxid, @companyx, @companyxgroup, @access, @select_company, @select_user, @username, @access_type, 'done', @access_code, @module_name, @transaction_description, @transaction_page, @sub_module)"
                Dim cmd311 As SqlCommand = New SqlCommand(str311, cn311)
                cmd311.Parameters.AddWithValue("@username", sqlreader3("username"))
                cmd311.Parameters.AddWithValue("@companyxid", If(ac_companyxid, ""))
                cmd311.Parameters.AddWithValue("@companyx", If(ac_companyx, ""))
                cmd311.Parameters.AddWithValue("@companyxgroup", If(ac_companyxgroup, ""))
                cmd311.Parameters.AddWithValue("@access", If(ac_access, ""))
                cmd311.Parameters.AddWithValue("@select_company", If(ac_select_company, ""))
                cmd311.Parameters.AddWithValue("@select_user", If(ac_select_user, ""))
                cmd311.Parameters.AddWithValue("@access_type", If(ac_access_type, ""))
                cmd311.Parameters.AddWithValue("@access_code", If(ac_access_code, ""))
                cmd311.Parameters.AddWithValue("@module_name", If(ac_module_name, ""))
                cmd311.Parameters.AddWithValue("@transaction_description", If(ac_transaction_description, ""))
                cmd311.Parameters.AddWithValue("@transaction_page", If(ac_transaction_page, ""))
                cmd311.Parameters.AddWithValue("@sub_module", If(ac_sub_module, ""))
                Dim dr21 As SqlDataReader
                ' As in the uploads, ExecuteReader runs the insert, and the reader closes along
                ' with cn311.
                dr21 = cmd311.ExecuteReader
                cmd311.CommandTimeout = 0
                cn311.Dispose()
                '-------------
                Dim cn32 As SqlConnection
                Dim sqlcmd32 As SqlCommand
                Dim sqlreader32 As SqlDataReader
                ' The tag goes to the remote row on its own connection. With ucn empty, the select
                ' returned only NULL access_level rows, and each gets a single space. That is not
                ' NULL, so the next empty-ucn download skips it.
                cn32 = New SqlConnection(connection_setting("sql.example/appdb"))
                cn32.Open()
                Dim str32 As String = "update access_control_review set access_level=@access_level where sn =@sn "
                sqlcmd32 = New SqlCommand(str32, cn32)
                ' The remote row's access_level gets a space and the ucn text added, so the select
                ' above skips it next time. With access_level "A1" and ucn "B2" the value is
                ' "A1 B2"; a NULL access_level gives " B2".
                sqlcmd32.Parameters.AddWithValue("@access_level", ac_access_level & " " & ucn.Text)
                ' ac_sn holds this row's remote sn, so only the row just copied is tagged.
                sqlcmd32.Parameters.AddWithValue("@sn", If(ac_sn, ""))
                sqlcmd32.ExecuteNonQuery()
                sqlcmd32.CommandTimeout = 0
                cn32.Dispose()

            End While
            ' Disposed only after the loop finishes without an exception.
            cn3.Dispose()

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Pushes local access_control_review rows for company varcompanyxid2 whose access_level is
    ''' NULL or 'update' to the remote table. It replaces remote rows with the same companyxid,
    ''' transaction_description and username, then marks each local row 'done'. It shares the ac_
    ''' fields with download_access_control_review, so after either routine returns, those fields
    ''' hold the last row it handled.
    ''' </summary>
    Sub upload_access_control_review()
        Try
            Dim cn2 As SqlConnection
            Dim sqlcmd2 As SqlCommand
            Dim sqlreader2 As SqlDataReader
            cn2 = New SqlConnection(Class1.strconnection)
            cn2.Open()
            ' Rows written by download_access_control_review carry 'done', so they never match
            ' this filter.
            Dim str2 As String = "select * from access_control_review where companyxid =@companyxid and (access_level is null OR access_level ='update') "
            sqlcmd2 = New SqlCommand(str2, cn2)
            sqlcmd2.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            sqlreader2 = sqlcmd2.ExecuteReader
            ' Each pass sends one row: remote delete, remote insert, then local mark.
            While sqlreader2.Read
                ' A NULL column sets the field to Nothing, and Nothing becomes an empty string in
                ' the insert.
                If IsDBNull(sqlreader2("sn")) Then
                    ac_sn = Nothing
                Else
                    ac_sn = sqlreader2("sn")
                End If

                If IsDBNull(sqlreader2("companyxid")) Then
                    ac_companyxid = Nothing
                Else
                    ac_companyxid = sqlreader2("companyxid")
                End If

                If IsDBNull(sqlreader2("companyx")) Then
                    ac_companyx = Nothing
                Else
                    ac_companyx = sqlreader2("companyx")
                End If

                If IsDBNull(sqlreader2("companyxgroup")) Then
                    ac_companyxgroup = Nothing
                Else
                    ac_companyxgroup = sqlreader2("companyxgroup")
                End If

                If IsDBNull(sqlreader2("access")) Then
                    ac_access = Nothing
                Else
                    ac_access = sqlreader2("access")
                End If

                If IsDBNull(sqlreader2("select_company")) Then
                    ac_select_company = Nothing
                Else
                    ac_select_company = sqlreader2("select_company")
                End If

                If IsDBNull(sqlreader2("select_user")) Then
                    ac_select_user = Nothing
                Else
                    ac_select_user = sqlreader2("select_user")
                End If


                If IsDBNull(sqlreader2("access_type")) Then
                    ac_access_type = Nothing
                Else
                    ac_access_type = sqlreader2("access_type")
                End If

                If IsDBNull(sqlreader2("access_level")) Then
                    ac_access_level = Nothing
                Else
                    ac_access_level = sqlreader2("access_level")
                End If


                If IsDBNull(sqlreader2("access_code")) Then
                    ac_access_code = Nothing
                Else
                    ac_access_code = sqlreader2("access_code")
                End If

                If IsDBNull(sqlreader2("module_name")) Then
                    ac_module_name = Nothing
                Else
                    ac_module_name = sqlreader2("module_name")
                End If

                If IsDBNull(sqlreader2("transaction_description")) Then
                    ac_transaction_description = Nothing
                Else
                    ac_transaction_description = sqlreader2("transaction_description")
                End If

                If IsDBNull(sqlreader2("transaction_page")) Then
                    ac_transaction_page = Nothing
                Else
                    ac_transaction_page = sqlreader2("transaction_page")
                End If

                If IsDBNull(sqlreader2("sub_module")) Then
                    ac_sub_module = Nothing
                Else
                    ac_sub_module = sqlreader2("sub_module")
                End If

                '-------------
                Dim cn31 As SqlConnection = New SqlConnection(connection_setting("sql.example/appdb"))
                cn31.Open()
                Dim str31 As String = "delete from access_control_review where companyxid =@companyxid and transaction_description =@transaction_description and username =@username "
                Dim cmd31 As SqlCommand = New SqlCommand(str31, cn31)
                cmd31.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cmd31.Parameters.AddWithValue("@transaction_description", If(ac_transaction_description, ""))
                ' username comes from the reader, as in the download, so a NULL username reaches
                ' the remote delete and insert as a database NULL.
                cmd31.Parameters.AddWithValue("@username", sqlreader2("username"))
                cmd31.ExecuteNonQuery()
                cmd31.CommandTimeout = 0
                cn31.Dispose()
                '-------------
                Dim cn311 As SqlConnection = New SqlConnection(connection_setting("sql.example/appdb"))
                cn311.Open()
                ' Unlike the download, access_level is copied as read: NULL becomes an empty
                ' string and 'update' stays 'update'. A later download with ucn "B2" tests "  " or
                ' " update " against '% B2 %' and finds no match. So it brings such a row back and
                ' tags it " B2" or "update B2".
                Dim str311 As String = "insert into access_control_review (companyxid, companyx, companyxgroup, access, select_company, select_user, username, access_type, access_level, access_code, module_name, transaction_description, transaction_page, sub_module) values (@companyxid, @companyx, @companyxgroup, @access, @select_company, @select_user, @username, @access_type, @access_level, @access_code, @module_name, @transaction_description, @transaction_page, @sub_module)"
                Dim cmd311 As SqlCommand = New SqlCommand(str311, cn311)
                cmd311.Parameters.AddWithValue("@username", sqlreader2("username"))
                cmd311.Parameters.AddWithValue("@companyxid", If(ac_companyxid, ""))
                cmd311.Parameters.AddWithValue("@companyx", If(ac_companyx, ""))
                cmd311.Parameters.AddWithValue("@companyxgroup", If(ac_companyxgroup, ""))
                cmd311.Parameters.AddWithValue("@access", If(ac_access, ""))
                cmd311.Parameters.AddWithValue("@select_company", If(ac_select_company, ""))
                cmd311.Parameters.AddWithValue("@select_user", If(ac_select_user, ""))
                cmd311.Parameters.AddWithValue("@access_type", If(ac_access_type, ""))
                cmd311.Parameters.AddWithValue("@access_level", If(ac_access_level, ""))
                cmd311.Parameters.AddWithValue("@access_code", If(ac_access_code, ""))
                cmd311.Parameters.AddWithValue("@module_name", If(ac_module_name, ""))
                cmd311.Parameters.AddWithValue("@transaction_description", If(ac_transaction_description, ""))
                cmd311.Parameters.AddWithValue("@transaction_page", If(ac_transaction_page, ""))
                cmd311.Parameters.AddWithValue("@sub_module", If(ac_sub_module, ""))
                Dim dr21 As SqlDataReader
                dr21 = cmd311.ExecuteReader
                cmd311.CommandTimeout = 0
                cn311.Dispose()
                '-------------
                Dim cn32 As SqlConnection
                Dim sqlcmd32 As SqlCommand
                Dim sqlreader32 As SqlDataReader
                ' The local row is marked through Class1.strconnection, on a connection separate
                ' from cn2, which still holds the open reader.
                cn32 = New SqlConnection(Class1.strconnection)
                cn32.Open()
                ' Set after the remote insert, so a row counts as sent only once its copy exists.
                ' The filter above then skips it on later runs.
                Dim str32 As String = "update access_control_review Set access_level='done' where sn =@sn"
                sqlcmd32 = New SqlCommand(str32, cn32)
                sqlcmd32.Parameters.AddWithValue("@sn", If(ac_sn, ""))
                sqlcmd32.ExecuteNonQuery()
                sqlcmd32.CommandTimeout = 0
                cn32.Dispose()

            End While
            ' Reached only if the loop completes without an exception.
            cn2.Dispose()
        Catch ex As Exception
        End Try

    End Sub



End Class
