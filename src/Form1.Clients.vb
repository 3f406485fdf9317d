' Keeps the client records of company varcompanyxid2 in step between the local database and a
' cloud database, using the internet column as a status word or a list of workstation tags.
' upload_client sends local rows whose internet is NULL or 'update' to the cloud, replacing the
' cloud row with the same company and cfileno, and then marks each one 'done' locally.
' downloading_client scans the company's cloud rows and, for each row whose internet text lacks
' this workstation's tag ucn.Text, stores its sn in the shared field snlclient and calls
' downloading_client_main. That method copies the cloud row into the local table and appends the
' tag to the cloud row, so the next scan skips it. Each of the three methods swallows any
' exception and stops at the step that failed.
Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports System.Data.SqlClient
Imports System.Data.OleDb

Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Permissions

Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "upload_Client"
    ''''''START upload_Client'''''''''''''''''''
    Sub upload_client()
        ' Sends every pending local record of company varcompanyxid2 to the cloud table. Each
        ' record is deleted there, inserted again, and then marked done locally. A NULL column
        ' clears its variable, so no value of the previous record is sent. Any exception ends the
        ' whole pass silently. A record that was not yet marked done stays pending and is
        ' sent again on the next call.
        Try
            ' Turns off the Windows Forms check that throws InvalidOperationException when a
            ' control is used from a thread other than the one that created it, so reading
            ' ucn.Text below does not raise that exception on such a thread.
            Control.CheckForIllegalCrossThreadCalls = False
            ' Local database. Its reader stays open for the whole loop, and a SqlConnection
            ' without multiple active result sets serves one open reader at a time, so every write
            ' inside the loop opens a connection of its own.
            Dim sqlcon As New SqlConnection(Class1.strconnection)
            Dim stringvaraction5 As String
            Dim sqlcommand5 As SqlCommand

            Dim Datareader5 As SqlDataReader

            ' One String per copied column. Typed columns such as numbers or dates are converted
            ' to their String form on assignment and reach the cloud as that text. The variable
            ' internet is declared here but not filled.
            Dim sn, fornational, business_type, cfileno, companyname, sex, caccount, caccountno, caddress, cperson, cphone, camountpaid, ccode, creferredby, payment, service, typevalue, dmonth, monthno, forddate, paymentfor, balance, status, status2, reference, referenceno, status3, oname, oposition, oemail, ophone, oaddress, ddate, dposition, email, internet As String
            sqlcon.Open()
            ' A row counts as pending only when internet is NULL or exactly 'update'. Rows this
            ' method marks 'done', and rows that downloading_client_main inserts with the
            ' workstation tag, fail both tests and are not sent.
            stringvaraction5 = "select * from arcadiaclient where companyxid = @companyxid and (internet is null OR internet ='update') "
            sqlcommand5 = New SqlCommand(stringvaraction5, sqlcon)
            ' A Nothing varcompanyxid2 becomes an empty string, so it matches only rows whose
            ' companyxid is the empty string and never rows where it is NULL.
            sqlcommand5.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            Datareader5 = sqlcommand5.ExecuteReader

            Do While Datareader5.Read

                'CLIENTS
                If IsDBNull(Datareader5.Item("sn")) Then
                    sn = Nothing
                Else
                    sn = Datareader5.Item("sn")
                End If
                If IsDBNull(Datareader5.Item("fornational")) Then
                    fornational = Nothing
                Else
                    fornational = Datareader5.Item("fornational")
                End If
                If IsDBNull(Datareader5.Item("business_type")) Then
                    business_type = Nothing
                Else
                    business_type = Datareader5.Item("business_type")
                End If

                If IsDBNull(Datareader5.Item("cfileno")) Then
                    cfileno = Nothing
                Else
                    cfileno = Datareader5.Item("cfileno")
                End If
                If IsDBNull(Datareader5.Item("CompanyName")) Then
                    companyname = Nothing
                Else
                    companyname = Datareader5.Item("companyname")
                End If
                If IsDBNull(Datareader5.Item("sex")) Then
                    sex = Nothing
                Else
                    sex = Datareader5.Item("sex")
                End If

                If IsDBNull(Datareader5.Item("caccount")) Then
                    caccount = Nothing
                Else
                    caccount = Datareader5.Item("caccount")
                End If
                If IsDBNull(Datareader5.Item("caccountno")) Then
                    caccountno = Nothing
                Else
                    caccountno = Datareader5.Item("caccountno")
                End If

                If IsDBNull(Datareader5.Item("caddress")) Then
                    caddress = Nothing
                Else
                    caddress = Datareader5.Item("caddress")
                End If
                If IsDBNull(Datareader5.Item("cperson")) Then
                    cperson = Nothing
                Else
                    cperson = Datareader5.Item("cperson")
                End If
                If IsDBNull(Datareader5.Item("cphone")) Then
                    cphone = Nothing
                Else
                    cphone = Datareader5.Item("cphone")
                End If
                If IsDBNull(Datareader5.Item("camountpaid")) Then
                    camountpaid = Nothing
                Else
                    camountpaid = Datareader5.Item("camountpaid")
                End If
                If IsDBNull(Datareader5.Item("ccode")) Then
                    ccode = Nothing
                Else
                    ccode = Datareader5.Item("ccode")
                End If
                If IsDBNull(Datareader5.Item("creferredby")) Then
                    creferredby = Nothing
                Else
                    creferredby = Datareader5.Item("creferredby")
                End If

                If IsDBNull(Datareader5.Item("payment")) Then
                    payment = Nothing
                Else
                    payment = Datareader5.Item("payment")
                End If
                'SERVICES
                If IsDBNull(Datareader5.Item("service")) Then
                    service = Nothing
                Else
                    service = Datareader5.Item("service")
                End If
                If IsDBNull(Datareader5.Item("Type")) Then
                    typevalue = Nothing
                Else
                    typevalue = Datareader5.Item("type")
                End If
                If IsDBNull(Datareader5.Item("dmonth")) Then
                    dmonth = Nothing
                Else
                    dmonth = Datareader5.Item("dmonth")
                End If
                If IsDBNull(Datareader5.Item("monthno")) Then
                    monthno = Nothing
                Else
                    monthno = Datareader5.Item("monthno")
                End If
                If IsDBNull(Datareader5.Item("forddate")) Then
                    forddate = Nothing
                Else
                    forddate = Datareader5.Item("forddate")
                End If
                If IsDBNull(Datareader5.Item("paymentfor")) Then
                    paymentfor = Nothing
                Else
                    paymentfor = Datareader5.Item("paymentfor")
                End If

                If IsDBNull(Datareader5.Item("balance")) Then
                    balance = Nothing
                Else
                    balance = Datareader5.Item("balance")
                End If
                If IsDBNull(Datareader5.Item("status")) Then
                    status = Nothing
                Else
                    status = Datareader5.Item("status")
                End If
                If IsDBNull(Datareader5.Item("status2")) Then
                    status2 = Nothing
                Else
                    status2 = Datareader5.Item("status2")
                End If

                If IsDBNull(Datareader5.Item("reference")) Then
                    reference = Nothing
                Else
                    reference = Datareader5.Item("reference")
                End If
                If IsDBNull(Datareader5.Item("referenceno")) Then
                    referenceno = Nothing
                Else
                    referenceno = Datareader5.Item("referenceno")
                End If
                If IsDBNull(Datareader5.Item("status3")) Then
                    status3 = Nothing
                Else
                    status3 = Datareader5.Item("status3")
                End If


                'OFFICERS
                If IsDBNull(Datareader5.Item("oname")) Then
                    oname = Nothing
                Else
                    oname = Datareader5.Item("oname")
                End If
                If IsDBNull(Datareader5.Item("oposition")) Then
                    oposition = Nothing
                Else
                    oposition = Datareader5.Item("oposition")
                End If

                If IsDBNull(Datareader5.Item("oemail")) Then
                    oemail = Nothing
                Else
                    oemail = Datareader5.Item("oemail")
                End If

                If IsDBNull(Datareader5.Item("ophone")) Then
                    ophone = Nothing
                Else
                    ophone = Datareader5.Item("ophone")
                End If
                If IsDBNull(Datareader5.Item("oaddress")) Then
                    oaddress = Nothing
                Else
                    oaddress = Datareader5.Item("oaddress")
                End If
                'DOCUMENTS
                If IsDBNull(Datareader5.Item("ddate")) Then
                    ddate = Nothing
                Else
                    ddate = Datareader5.Item("ddate")
                End If

                If IsDBNull(Datareader5.Item("dposition")) Then
                    dposition = Nothing
                Else
                    dposition = Datareader5.Item("dposition")
                End If


                If IsDBNull(Datareader5.Item("email")) Then
                    email = Nothing
                Else
                    email = Datareader5.Item("email")
                End If


                'delete
                Dim sqlconnectiondelete0 As New SqlConnection(connection_setting("sql.remote.example/remote_db"))
                ' Cloud rows are matched on company and cfileno rather than sn, because sn is not
                ' among the inserted columns and so differs between the two databases. Deleting
                ' every cloud row with this pair first means a record sent again after a failed
                ' pass does not appear twice.
                sqlconnectiondelete0.Open()
                Dim stringvaraactiondelete0 As String
                Dim sqlcommanddelete0 As SqlCommand
                stringvaraactiondelete0 = "delete from arcadiaclient where companyxid = @companyxid and cfileno = @cfileno "
                sqlcommanddelete0 = New SqlCommand(stringvaraactiondelete0, sqlconnectiondelete0)
                sqlcommanddelete0.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                ' A NULL cfileno is sent as an empty string. It then removes cloud rows whose
                ' cfileno is the empty string, which is also the value the insert below writes for
                ' it.
                sqlcommanddelete0.Parameters.AddWithValue("@cfileno", If(cfileno, ""))
                sqlcommanddelete0.ExecuteNonQuery()
                sqlcommanddelete0.CommandTimeout = 0
                sqlconnectiondelete0.Dispose()


                'clients
                Dim sqlconnectioninsert0 As New SqlConnection(connection_setting("sql.remote.example/remote_db"))
                sqlconnectioninsert0.Open()
                Dim stringvaraactioninsert0 As String
                Dim sqlcommandinsert0 As SqlCommand
                Dim datareaderinsert0 As SqlDataReader
                ' There are 38 target columns, and each is bound to @p0 to @p37 in the same order.
                ' sn is left out, so the cloud row gets whatever sn the cloud table supplies.
                stringvaraactioninsert0 = "insert into arcadiaclient (fornational,companyxid,companyx,companyxgroup,business_type,cfileno,companyname,sex,caccount,caccountno,caddress,cperson,cphone,camountpaid,ccode,creferredby,payment,service,type,dmonth,monthno,forddate,paymentfor,balance,status,status2,reference,referenceno,status3,oname,oposition,oemail,ophone,oaddress,ddate,dposition,email,internet) values (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11,@p12,@p13,@p14,@p15,@p16,@p17,@p18,@p19,@p20,@p21,@p22,@p23,@p24,@p25,@p26,@p27,@p28,@p29,@p30,@p31,@p32,@p33,@p34,@p35,@p36,@p37)"
                sqlcommandinsert0 = New SqlCommand(stringvaraactioninsert0, sqlconnectioninsert0)
                ' Position i in this array feeds @pi and therefore the i-th column above. For
                ' example, index 1 is varcompanyxid2 for companyxid and index 5 is cfileno. A
                ' column added to either list must be added at the same position in the other.
                ' companyx and companyxgroup are form fields shared by every row. The last value,
                ' ucn.Text, lands in internet, so the cloud row starts tagged with the uploading
                ' workstation and downloading_client on that workstation skips it.
                Dim insertvalues() As String = {fornational, varcompanyxid2, companyx, companyxgroup, business_type, cfileno, companyname, sex, caccount, caccountno, caddress, cperson, cphone, camountpaid, ccode, creferredby, payment, service, typevalue, dmonth, monthno, forddate, paymentfor, balance, status, status2, reference, referenceno, status3, oname, oposition, oemail, ophone, oaddress, ddate, dposition, email, ucn.Text}
                For insertindex As Integer = 0 To insertvalues.Length - 1
                    ' Because of If(...,""), every parameter carries a value rather than Nothing.
                    ' A NULL local column therefore reaches the cloud as an empty string, not as
                    ' NULL.
                    sqlcommandinsert0.Parameters.AddWithValue("@p" & insertindex, If(insertvalues(insertindex), ""))
                Next
                datareaderinsert0 = sqlcommandinsert0.ExecuteReader
                sqlcommandinsert0.CommandTimeout = 0

                sqlconnectioninsert0.Dispose()

                sqlconnectioninsert0.Dispose()

                'loop
                Dim sqlconnectionloop As New SqlConnection(Class1.strconnection)
                ' The row is marked 'done' only after the cloud insert returns. If the delete or
                ' insert throws, the Catch ends the pass before this point, and the local row
                ' keeps its pending value.
                sqlconnectionloop.Open()
                Dim stringvaraactionloop As String
                Dim sqlcommandloop As SqlCommand
                ' 'done' is neither NULL nor 'update', so the query at the top of this method no
                ' longer selects the row until something sets internet back.
                stringvaraactionloop = "update arcadiaclient Set internet='done' where sn = @sn"
                sqlcommandloop = New SqlCommand(stringvaraactionloop, sqlconnectionloop)
                ' The row is identified by its local sn, which was read from the same row in the
                ' reader. A NULL sn is sent as an empty string.
                sqlcommandloop.Parameters.AddWithValue("@sn", If(sn, ""))
                sqlcommandloop.ExecuteNonQuery()
                sqlcommandloop.CommandTimeout = 0
                sqlconnectionloop.Dispose()
                sqlconnectionloop.Dispose()

            Loop
            ' Reached only when every pending row has gone through all three steps without an
            ' exception.
            sqlcon.Dispose()

        Catch ex As Exception

        End Try
    End Sub
    ''''''END upload_Client'''''''''''''''

#End Region

#Region "downloading_Client"

    ''''''START downloading_Client'''''''''''''''''''
    Sub downloading_client()
        ' Whether a row has already been handled on this workstation is read from the cloud row's
        ' internet text, not from anything stored locally. The reader on sqlcon1 stays open while
        ' downloading_client_main runs for each chosen row, and that method uses connections of
        ' its own.
        Try
            Control.CheckForIllegalCrossThreadCalls = False
            Dim sqlcon1 As New SqlConnection(connection_setting("sql.remote.example/remote_db"))
            sqlcon1.Open()
            Dim stringvaraaction1 As String
            Dim sqlcommand1 As SqlCommand
            Dim Datareader1 As SqlDataReader

            ' Every cloud row of the company is returned. The choice of which rows to download is
            ' made in code below, using the tags in internet.
            stringvaraaction1 = "select * from arcadiaclient where companyxid = @companyxid "
            sqlcommand1 = New SqlCommand(stringvaraaction1, sqlcon1)
            sqlcommand1.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            Datareader1 = sqlcommand1.ExecuteReader
            Do While Datareader1.Read
                If IsDBNull(Datareader1.Item("sn")) Then
                Else
                    ' snlclient is the field through which downloading_client_main learns which
                    ' cloud row to copy. It is set before the tag test, so it holds this row's sn
                    ' when that method runs.
                    snlclient = Datareader1.Item("sn")
                End If
                ' A cloud row whose internet is NULL is never downloaded. Rows written by
                ' upload_client always carry at least the uploader's tag.
                If IsDBNull(Datareader1.Item("internet")) Then
                Else

                    ' Worked example: with internet "PC1 PC2" and ucn.Text "PC2", InStr(" PC1 PC2
                    ' ", " PC2 ") returns 5, so the row is skipped. With ucn.Text "PC", the search
                    ' for " PC " returns 0, so the row is downloaded. A tag that is only part of
                    ' another tag does not count as found.
                    Dim varinternet_cloud As String = Datareader1.Item("internet")
                    ' InStr returns 0 when ucn.Text is not one of the space-separated words of the
                    ' internet text; an empty ucn.Text counts as found.
                    If InStr(" " & varinternet_cloud & " ", " " & ucn.Text & " ") > 0 OrElse ucn.Text = "" Then
                    Else
                        ' Runs synchronously for this one row before the loop moves on to the next
                        ' cloud row.
                        downloading_client_main()
                    End If

                End If

            Loop

        Catch ex As Exception

        End Try

    End Sub
    ''''''END downloading_Client'''''''''''''''
    Sub downloading_client_main()
        ' Copies the cloud row whose sn equals snlclient into the local table, replacing the local
        ' copy of the same file. It then appends this workstation's tag to that cloud row.
        ' snlclient must already be set, which downloading_client does just before the call.
        Try
            Control.CheckForIllegalCrossThreadCalls = False
            Dim sqlcon As New SqlConnection(connection_setting("sql.remote.example/remote_db"))
            Dim stringvaraction5 As String
            Dim sqlcommand5 As SqlCommand

            Dim Datareader5 As SqlDataReader

            ' These variables start as Nothing on each call, and a NULL column leaves its variable
            ' untouched. For the first row read, a NULL column is therefore inserted locally as an
            ' empty string, just as in upload_client.
            Dim sn, fornational, business_type, cfileno, companyname, sex, caccount, caccountno, caddress, cperson, cphone, camountpaid, ccode, creferredby, payment, service, typevalue, dmonth, monthno, forddate, paymentfor, balance, status, status2, reference, referenceno, status3, oname, oposition, oemail, ophone, oaddress, ddate, dposition, email, internet As String
            sqlcon.Open()
            ' Only the cloud row or rows with the sn chosen by downloading_client are read.
            stringvaraction5 = "select * from arcadiaclient where sn ='" & snlclient & "'"
            sqlcommand5 = New SqlCommand(stringvaraction5, sqlcon)
            Datareader5 = sqlcommand5.ExecuteReader

            Do While Datareader5.Read

                'CLIENTS
                If IsDBNull(Datareader5.Item("sn")) Then
                Else
                    sn = Datareader5.Item("sn")
                End If
                If IsDBNull(Datareader5.Item("fornational")) Then
                Else
                    fornational = Datareader5.Item("fornational")
                End If
                If IsDBNull(Datareader5.Item("business_type")) Then
                Else
                    business_type = Datareader5.Item("business_type")
                End If

                If IsDBNull(Datareader5.Item("cfileno")) Then
                Else
                    cfileno = Datareader5.Item("cfileno")
                End If
                If IsDBNull(Datareader5.Item("CompanyName")) Then
                Else
                    companyname = Datareader5.Item("companyname")
                End If
                If IsDBNull(Datareader5.Item("sex")) Then
                Else
                    sex = Datareader5.Item("sex")
                End If

                If IsDBNull(Datareader5.Item("caccount")) Then
                Else
                    caccount = Datareader5.Item("caccount")
                End If
                If IsDBNull(Datareader5.Item("caccountno")) Then
                Else
                    caccountno = Datareader5.Item("caccountno")
                End If

                If IsDBNull(Datareader5.Item("caddress")) Then
                Else
                    caddress = Datareader5.Item("caddress")
                End If
                If IsDBNull(Datareader5.Item("cperson")) Then
                Else
                    cperson = Datareader5.Item("cperson")
                End If
                If IsDBNull(Datareader5.Item("cphone")) Then
                Else
                    cphone = Datareader5.Item("cphone")
                End If
                If IsDBNull(Datareader5.Item("camountpaid")) Then
                Else
                    camountpaid = Datareader5.Item("camountpaid")
                End If
                If IsDBNull(Datareader5.Item("ccode")) Then
                Else
                    ccode = Datareader5.Item("ccode")
                End If
                If IsDBNull(Datareader5.Item("creferredby")) Then
                Else
                    creferredby = Datareader5.Item("creferredby")
                End If

                If IsDBNull(Datareader5.Item("payment")) Then
                Else
                    payment = Datareader5.Item("payment")
                End If
                'SERVICES
                If IsDBNull(Datareader5.Item("service")) Then
                Else
                    service = Datareader5.Item("service")
                End If
                If IsDBNull(Datareader5.Item("Type")) Then
                Else
                    typevalue = Datareader5.Item("type")
                End If
                If IsDBNull(Datareader5.Item("dmonth")) Then
                Else
                    dmonth = Datareader5.Item("dmonth")
                End If
                If IsDBNull(Datareader5.Item("monthno")) Then
                Else
                    monthno = Datareader5.Item("monthno")
                End If
                If IsDBNull(Datareader5.Item("forddate")) Then
                Else
                    forddate = Datareader5.Item("forddate")
                End If
                If IsDBNull(Datareader5.Item("paymentfor")) Then
                Else
                    paymentfor = Datareader5.Item("paymentfor")
                End If

                If IsDBNull(Datareader5.Item("balance")) Then
                Else
                    balance = Datareader5.Item("balance")
                End If
                If IsDBNull(Datareader5.Item("status")) Then
                Else
                    status = Datareader5.Item("status")
                End If
                If IsDBNull(Datareader5.Item("status2")) Then
                Else
                    status2 = Datareader5.Item("status2")
                End If

                If IsDBNull(Datareader5.Item("reference")) Then
                Else
                    reference = Datareader5.Item("reference")
                End If
                If IsDBNull(Datareader5.Item("referenceno")) Then
                Else
                    referenceno = Datareader5.Item("referenceno")
                End If
                If IsDBNull(Datareader5.Item("status3")) Then
                Else
                    status3 = Datareader5.Item("status3")
                End If


                'OFFICERS
                If IsDBNull(Datareader5.Item("oname")) Then
                Else
                    oname = Datareader5.Item("oname")
                End If
                If IsDBNull(Datareader5.Item("oposition")) Then
                Else
                    oposition = Datareader5.Item("oposition")
                End If

                If IsDBNull(Datareader5.Item("oemail")) Then
                Else
                    oemail = Datareader5.Item("oemail")
                End If

                If IsDBNull(Datareader5.Item("ophone")) Then
                Else
                    ophone = Datareader5.Item("ophone")
                End If
                If IsDBNull(Datareader5.Item("oaddress")) Then
                Else
                    oaddress = Datareader5.Item("oaddress")
                End If
                'DOCUMENTS
                If IsDBNull(Datareader5.Item("ddate")) Then
                Else
                    ddate = Datareader5.Item("ddate")
                End If

                If IsDBNull(Datareader5.Item("dposition")) Then
                Else
                    dposition = Datareader5.Item("dposition")
                End If


                If IsDBNull(Datareader5.Item("email")) Then
                Else
                    email = Datareader5.Item("email")
                End If


                'delete
                Dim sqlconnectiondelete0 As New SqlConnection(Class1.strconnection)
                ' Local database, reached on its own connection because the cloud reader on sqlcon
                ' is still open.
                sqlconnectiondelete0.Open()
                Dim stringvaraactiondelete0 As String
                Dim sqlcommanddelete0 As SqlCommand
                ' The local copy of the same file is replaced, as upload_client replaces the cloud
                ' one; a local row still waiting to upload is kept. The cloud record stays for
                ' its tag below.
                stringvaraactiondelete0 = "delete from arcadiaclient where companyxid = @companyxid and cfileno = @cfileno and internet <> 'update' "
                ' With standard NULL comparison, a local row whose internet is NULL also fails the
                ' <> 'update' test and is kept. Both kinds of row that upload_client treats as
                ' pending therefore survive the download.
                sqlcommanddelete0 = New SqlCommand(stringvaraactiondelete0, sqlconnectiondelete0)
                sqlcommanddelete0.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                sqlcommanddelete0.Parameters.AddWithValue("@cfileno", If(cfileno, ""))
                sqlcommanddelete0.ExecuteNonQuery()
                sqlcommanddelete0.CommandTimeout = 0
                sqlconnectiondelete0.Dispose()


                'clients
                Dim sqlconnectioninsert0 As New SqlConnection(Class1.strconnection)
                sqlconnectioninsert0.Open()
                Dim stringvaraactioninsert0 As String
                Dim sqlcommandinsert0 As SqlCommand
                Dim datareaderinsert0 As SqlDataReader
                stringvaraactioninsert0 = "insert into arcadiaclient (fornational,companyxid,companyx,companyxgroup,business_type,cfileno,companyname,sex,caccount,caccountno,caddress,cperson,cphone,camountpaid,ccode,creferredby,payment,service,type,dmonth,monthno,forddate,paymentfor,balance,status,status2,reference,referenceno,status3,oname,oposition,oemail,ophone,oaddress,ddate,dposition,email,internet) values (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11,@p12,@p13,@p14,@p15,@p16,@p17,@p18,@p19,@p20,@p21,@p22,@p23,@p24,@p25,@p26,@p27,@p28,@p29,@p30,@p31,@p32,@p33,@p34,@p35,@p36,@p37)"
                sqlcommandinsert0 = New SqlCommand(stringvaraactioninsert0, sqlconnectioninsert0)
                ' The positional mapping to @p0 to @p37 is the same as in upload_client. Here the
                ' last value puts ucn.Text into the local internet column. That value is neither
                ' NULL nor 'update', so upload_client does not send the downloaded row back to the
                ' cloud.
                Dim insertvalues() As String = {fornational, varcompanyxid2, companyx, companyxgroup, business_type, cfileno, companyname, sex, caccount, caccountno, caddress, cperson, cphone, camountpaid, ccode, creferredby, payment, service, typevalue, dmonth, monthno, forddate, paymentfor, balance, status, status2, reference, referenceno, status3, oname, oposition, oemail, ophone, oaddress, ddate, dposition, email, ucn.Text}
                For insertindex As Integer = 0 To insertvalues.Length - 1
                    sqlcommandinsert0.Parameters.AddWithValue("@p" & insertindex, If(insertvalues(insertindex), ""))
                Next
                datareaderinsert0 = sqlcommandinsert0.ExecuteReader
                sqlcommandinsert0.CommandTimeout = 0

                sqlconnectioninsert0.Dispose()

                sqlconnectioninsert0.Dispose()

                'LOOP
                Dim sqlconnectionselect11 As New SqlConnection(connection_setting("sql.remote.example/remote_db"))
                sqlconnectionselect11.Open()
                Dim stringvaraactionselect11 As String
                Dim sqlcommandselect11 As SqlCommand
                Dim datareaderselect11 As SqlDataReader

                ' The row is read again so the tag is appended to its current internet text,
                ' rather than to the value downloading_client saw.
                stringvaraactionselect11 = "select * from arcadiaclient  where sn ='" & snlclient & "' "
                sqlcommandselect11 = New SqlCommand(stringvaraactionselect11, sqlconnectionselect11)
                datareaderselect11 = sqlcommandselect11.ExecuteReader
                If datareaderselect11.Read Then
                    ' internet is non-NULL here, because downloading_client calls this method only
                    ' for rows whose internet is not NULL. The value is kept in the form field
                    ' varinternet.
                    varinternet = datareaderselect11.Item("internet")
                    Dim sqlconnectionupdate As New SqlConnection(connection_setting("sql.remote.example/remote_db"))
                    sqlconnectionupdate.Open()
                    Dim stringvaraactionupdate As String
                    Dim sqlcommandupdate As SqlCommand
                    ' Worked example: with varinternet "PC1" and ucn.Text "PC2", the new text is
                    ' "PC1 PC2". A later scan on PC2 then finds " PC2 " inside " PC1 PC2 " and
                    ' skips the row.
                    stringvaraactionupdate = "update arcadiaclient set internet = @internet where sn ='" & snlclient & "' "
                    sqlcommandupdate = New SqlCommand(stringvaraactionupdate, sqlconnectionupdate)
                    ' Tags are separated by a single space. downloading_client looks for this
                    ' workstation's tag as a whole word between them.
                    sqlcommandupdate.Parameters.AddWithValue("@internet", varinternet & " " & ucn.Text)
                    sqlcommandupdate.ExecuteNonQuery()
                    sqlcommandupdate.CommandTimeout = 0
                    sqlconnectionupdate.Dispose()
                    sqlconnectionupdate.Dispose()
                End If
                sqlconnectionselect11.Dispose()

            Loop

            ' Reached only when every row with this sn has been copied and tagged without an
            ' exception.
            sqlcon.Dispose()
            sqlcon.Dispose()


        Catch ex As Exception

        End Try
    End Sub
    ''''''END downloading_Client'''''''''''''''

#End Region

End Class
