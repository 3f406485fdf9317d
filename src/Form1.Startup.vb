' Runs a tray-resident form that links a local SQL Server database to a remote one and an FTP
' folder. Form1_Load first calls call_connection so that strconnection is set before any query
' runs. It then reads per-company settings rows from account_usersettings into shared fields and
' check boxes; each row is keyed by its location column and holds its value in homepage. Those
' fields, mainly varcompanyxid2 and the companyxid3 and companyxid4 text boxes, are what
' uploadfile and user_name_LostFocus later use. uploadfile moves one pending attachment per call
' to the remote profile table and the FTP folder, and marks the local rows once the work is done.
Imports System.Net.Mail
Imports System.Data.SqlClient
Imports System.IO
Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Net

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The random source and both counters are set before InitializeComponent, so they already hold
    ''' values while the designer code creates and wires the controls.
    ''' </summary>
    Public Sub New()
        rnd = New Random()
        forcountx = 1
        forcountx2 = 1
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds a five-character code in invoiceno, where each character is a letter or a digit.
    ''' invoiceno is set to "0" first, so that is the value left if anything inside the Try throws.
    ''' </summary>
    Public Sub randomnumber()
        Try
            invoiceno = "0"
            Dim allowchars As Char() = "ABCDEFGHIJKLMNOPQRSTUVWXYZ".ToCharArray()
            Dim allownum As Char() = "0123456789".ToCharArray()
            ' The generator is local to this call, so the codes do not depend on the rnd field
            ' that the constructor creates.
            Dim rd As New Random()
            Dim sb As String = String.Empty

            Dim chars As String = String.Empty

            chars = "BOX_A"

            ' Each pass appends exactly one character, so the loop stops at length 5. For each
            ' character a coin flip picks the pool first, so one given letter has chance 1/52 and
            ' one given digit 1/20. For example, flips 0,1,1,0,1 give the pattern
            ' letter-digit-digit-letter-digit, such as "K47B2".
            While sb.Length < 5
                If (rd.Next(0, 2) = 0) Then
                    sb += allowchars(rd.Next(0, allowchars.Length))
                Else

                    sb += allownum(rd.Next(0, allownum.Length))
                End If
            End While

            invoiceno = sb
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Every query in this form uses strconnection, so this call must come before any of them;
    ''' Form1_Load makes it its first database step.
    ''' </summary>
    Public Sub call_connection()
        Dim machinename As String
        machinename = System.Environment.MachineName 'find the computer name

        ' The server is the local computer name; the database, login and Connection Timeout come
        ' from the program's settings file.
        strconnection = "server=" + machinename + ";" + connection_setting("local")
    End Sub

    ''' <summary>
    ''' Works like call_connection but targets the fixed server name instead of this machine. Since
    ''' it overwrites strconnection, every later query goes to that server until call_connection
    ''' runs again.
    ''' </summary>
    Public Sub call_server()
        Dim machinename As String
        machinename = "server2"
        strconnection = "server=" + machinename + ";" + connection_setting("local")
    End Sub
    ''' <summary>
    ''' Handles at most one pending attachment per call, meaning one account_attachment row whose
    ''' img2 is still null. It copies the matching chart entry into the remote tblProfile table,
    ''' marks that entry 'imageonline', uploads the file over FTP, and only then sets img2 to
    ''' 'online'. Because the final mark comes last, any failure earlier leaves the row pending, and
    ''' the next call picks it up again.
    ''' </summary>
    Public Sub uploadfile()
        ' A failure is written to the console and the caller gets no signal; a pending attachment
        ' simply stays pending.
        Dim connectionB As SqlConnection = Nothing
        Try

            ' This lets the method read the user_name, password and companyxid text boxes from a
            ' thread other than the UI thread without the cross-thread InvalidOperationException.
            Control.CheckForIllegalCrossThreadCalls = False

            connectionB = New SqlConnection(strconnection)
            connectionB.Open()
            Dim sqlq As String
            Dim cmd As SqlCommand
            Dim reader As SqlDataReader

            Dim image_name As String
            Dim filetype As String
            Dim imid As String
            Dim itemcode As String
            ' A null img2 is what marks an attachment as pending, and only the first row the
            ' reader returns is handled in this call.
            sqlq = "select * from account_attachment where companyxid =@companyxid and img2 is null "
            cmd = New SqlCommand(sqlq, connectionB)
            cmd.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            reader = cmd.ExecuteReader
            If reader.Read Then 'show record....................
                ' When a column is null, its local stays Nothing. The later If(x, "") calls and VB
                ' string concatenation then treat it as an empty string.
                If IsDBNull(reader("imagename")) = True Then

                Else
                    image_name = reader("imagename")
                End If
                If IsDBNull(reader("type")) = True Then

                Else
                    filetype = reader("type")
                End If

                If IsDBNull(reader("imid")) = True Then

                Else
                    imid = reader("imid")
                End If


                If IsDBNull(reader("itemcode")) = True Then

                Else
                    itemcode = reader("itemcode")
                End If

                Dim connection2 As SqlConnection = New SqlConnection(strconnection)
                connection2.Open()
                Dim sqlq12 As String
                Dim cmd12 As SqlCommand
                Dim reader12 As SqlDataReader


                Dim description As String
                Dim description2 As String
                Dim price As Double

                ' The attachment's itemcode is looked up as an accountid of the same company. If
                ' no row matches, the profile insert and the status update are skipped, but the
                ' FTP upload below still runs.
                sqlq12 = "select * from payroll_accountchart_accountid where companyxid =@companyxid and accountid =@accountid "
                cmd12 = New SqlCommand(sqlq12, connection2)
                cmd12.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cmd12.Parameters.AddWithValue("@accountid", If(itemcode, ""))
                reader12 = cmd12.ExecuteReader
                If reader12.Read Then 'show record....................


                    If IsDBNull(reader12("accountid")) = True Then

                    Else
                        ' The stored accountid is the same key that was just matched, and it
                        ' becomes the key used by the status update further down.
                        itemcode = reader12("accountid")
                    End If


                    If IsDBNull(reader12("description")) = True Then

                    Else
                        description = reader12("description")
                    End If
                    If IsDBNull(reader12("description2")) = True Then

                    Else
                        description2 = reader12("description2")
                    End If

                    ' When price is null it stays 0, so the profile row gets CStr(0), which is
                    ' "0". CStr follows the current culture, so 12.5 may be written as "12.5" or
                    ' "12,5".
                    If IsDBNull(reader12("price")) = True Then

                    Else
                        price = reader12("price")
                    End If

                    Dim ftpadd2 As String

                    ' The photo path is the image name under img\; for example, "a.jpg" becomes
                    ' "img\a.jpg". This value is also the key checked by the NOT EXISTS guard in
                    ' the insert.
                    ftpadd2 = "img\" + image_name


                    ' This connection string is looked up by name through connection_setting and
                    ' is not built from strconnection, so the profile row goes to a different
                    ' database from the local tables.
                    Dim connectiongroup As SqlConnection = New SqlConnection(connection_setting("SQL5109.site4now.net/<database>"))
                    connectiongroup.Open()
                    Dim sql2 As String
                    Dim cmd2 As SqlCommand
                    Dim reader2 As SqlDataReader

                    ' A retry of an attachment whose upload failed adds no second profile for
                    ' the same photo.
                    sql2 = "insert into tblProfile (type,firstname,address,amountpaid,photos,category) select @type,@firstname,@address,@amountpaid,@photos,@category where not exists (select 1 from tblProfile where photos =@photos)"
                    cmd2 = New SqlCommand(sql2, connectiongroup)
                    cmd2.Parameters.AddWithValue("@type", If(filetype, ""))
                    ' The account's description2 fills firstname, while description fills both
                    ' address and category.
                    cmd2.Parameters.AddWithValue("@firstname", If(description2, ""))
                    cmd2.Parameters.AddWithValue("@address", If(description, ""))
                    cmd2.Parameters.AddWithValue("@amountpaid", CStr(price))
                    cmd2.Parameters.AddWithValue("@photos", ftpadd2)
                    cmd2.Parameters.AddWithValue("@category", If(description, ""))
                    ' The INSERT runs when the command executes. The reader that comes back
                    ' carries no rows this method uses.
                    reader2 = cmd2.ExecuteReader
                    cmd2.CommandTimeout = 0
                    connectiongroup.Dispose()

                    Dim connectiony As SqlConnection = New SqlConnection(strconnection)
                    connectiony.Open()
                    Dim sql23 As String
                    Dim cmd23 As SqlCommand

                    ' The chart entry's status records that its image has been sent, and only the
                    ' row of this company and account is changed.
                    sql23 = "update payroll_accountchart_accountid set status='" & "imageonline" & "' where companyxid =@companyxid and accountid =@accountid "
                    cmd23 = New SqlCommand(sql23, connectiony)
                    cmd23.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                    cmd23.Parameters.AddWithValue("@accountid", If(itemcode, ""))
                    cmd23.ExecuteNonQuery()
                    cmd23.CommandTimeout = 0
                    connectiony.Dispose()
                    ' The beep marks the end of the profile and status step, separately from the
                    ' beep after the upload.
                    Beep()
                End If

                connection2.Dispose()


                ' The text in companyxid4 comes from the web_companyid setting's homepage and is
                ' used as a URI prefix, so it must end with a path separator. If the resulting URI
                ' is not ftp, the cast to FtpWebRequest throws and the attachment stays pending.
                Dim request As FtpWebRequest = WebRequest.Create(companyxid4.Text + image_name)


                ' The FTP login comes straight from the two text boxes on the form, as the user
                ' left them.
                request.Credentials = New NetworkCredential(user_name.Text, password.Text)
                request.Method = WebRequestMethods.Ftp.UploadFile


                ' The local file is the companyxid3 folder prefix plus the same image name. A
                ' missing file throws here, after the profile insert but before the attachment is
                ' marked.
                Dim bFile() As Byte = System.IO.File.ReadAllBytes(companyxid3.Text + image_name)

                Dim reqStrm As System.IO.Stream = request.GetRequestStream
                reqStrm.Write(bFile, 0, bFile.Length)


                ' Disposing the request stream ends the upload body. A transfer failure surfaces
                ' as an exception and goes to the Catch.
                reqStrm.Dispose()

                Dim connection As SqlConnection = New SqlConnection(strconnection)
                connection.Open()
                Dim sql As String
                Dim cmd1 As SqlCommand

                ' The attachment is marked only after the upload returned without an exception,
                ' and this mark takes the row out of the pending query above.
                sql = "update account_attachment set img2='" & "online" & "' where companyxid =@companyxid and imid =@imid "
                cmd1 = New SqlCommand(sql, connection)
                cmd1.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                cmd1.Parameters.AddWithValue("@imid", If(imid, ""))
                cmd1.ExecuteNonQuery()
                cmd1.CommandTimeout = 0
                connection.Dispose()
                Beep()

            End If
            ' Disposing an already disposed SqlConnection has no effect, so the Finally block can
            ' dispose connectionB again to cover the exception path.
            connectionB.Dispose()

        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        Finally
            If connectionB IsNot Nothing Then connectionB.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Closes the form when companyxid4 holds one exact literal value. This handler has no Handles
    ''' clause, so it runs only if it is attached with AddHandler.
    ''' </summary>
    Private Sub web_address_TextChanged(sender As Object, e As EventArgs)
        If companyxid4.Text = "pispdf1" Then
            Me.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Stores the typed user name as the company's web_username setting each time the box loses
    ''' focus. Any error is swallowed without a message.
    ''' </summary>
    Private Sub user_name_LostFocus(sender As Object, e As EventArgs) Handles user_name.LostFocus

        Try
            Dim connectiony As SqlConnection = New SqlConnection(strconnection)
            connectiony.Open()
            Dim sql23 As String
            Dim cmd23 As SqlCommand
            ' Deleting before inserting keeps at most one web_username row for this company,
            ' whatever was stored before.
            sql23 = "delete from account_usersettings where companyxid =@companyxid and location ='" & "web_username" & "' "
            cmd23 = New SqlCommand(sql23, connectiony)
            cmd23.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            cmd23.ExecuteNonQuery()
            cmd23.CommandTimeout = 0
            connectiony.Dispose()

            Dim connection As SqlConnection = New SqlConnection(strconnection)
            connection.Open()
            Dim sql As String
            Dim cmd As SqlCommand
            Dim reader As SqlDataReader

            ' The group value written here is the companyxgroup that Form1_Load read from the
            ' web_companygroup setting. If this insert fails after the delete succeeded, the
            ' company is left with no web_username row.
            sql = "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup)values (@homepage,'" & "web_username" & "',@companyxid,@companyx,@companyxgroup)"
            cmd = New SqlCommand(sql, connection)
            cmd.Parameters.AddWithValue("@homepage", user_name.Text)
            cmd.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            cmd.Parameters.AddWithValue("@companyx", If(companyx, ""))
            cmd.Parameters.AddWithValue("@companyxgroup", If(companyxgroup, ""))
            reader = cmd.ExecuteReader
            cmd.CommandTimeout = 0
            connection.Dispose()
            Beep()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' The load runs in this order: set the connection string, remove orphaned settings, hide to
    ''' the tray, then load the company identity, company info and group. The remaining settings,
    ''' the accounting period, UCN and mail fields are read only when at least one printer is
    ''' installed. With no printer, those check boxes keep their designer values and varmail,
    ''' varpassword, varfile and varemail stay unset.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        set_file.Visible = False

        call_connection()

        Using connectionu As SqlConnection = New SqlConnection(strconnection)
            connectionu.Open()

            ' This removes settings rows that carry no company id. Inserts in this file pass ""
            ' rather than null, so they are not matched by this delete.
            Using cmdu As SqlCommand = New SqlCommand("DELETE FROM account_usersettings WHERE companyxid IS NULL", connectionu)
                cmdu.CommandTimeout = 0
                cmdu.ExecuteNonQuery()
            End Using
        End Using


        Control.CheckForIllegalCrossThreadCalls = False

        ' With the taskbar button hidden and the window minimized, the tray icon is the only way
        ' to bring the form back.
        Me.ShowInTaskbar = False
        Me.WindowState = FormWindowState.Minimized
        notifyIcon1.Visible = True

        Dim connectionB As SqlConnection = New SqlConnection(strconnection)
        connectionB.Open()
        Dim sqlq As String
        Dim cmd As SqlCommand
        Dim reader As SqlDataReader

        ' The web_companyid row is not filtered by company and the query has no ORDER BY, so if
        ' several such rows exist, the one the server returns first decides the company.
        sqlq = "select * from account_usersettings where location ='web_companyid' "
        cmd = New SqlCommand(sqlq, connectionB)
        reader = cmd.ExecuteReader
        cmd.CommandTimeout = 0
        If reader.Read Then 'show record....................
            ' If homepage is null, none of the company fields are loaded, and varcompanyxid2 keeps
            ' its previous value. Later company-filtered queries then pass "" when that value is
            ' Nothing.
            If IsDBNull(reader("homepage")) = True Then

            Else
                Me.companyxid2.Text = reader("companyxid")
                If IsDBNull(reader("companyx")) = True Then
                    Me.companyxid3.Text = ""
                Else
                    Me.companyxid3.Text = reader("companyx")
                End If

                If IsDBNull(reader("homepage")) = True Then
                    Me.companyxid4.Text = ""
                Else
                    Me.companyxid4.Text = reader("homepage")
                End If
                ' These fields carry the identity into other methods. varcompanyxid2 is the key in
                ' every company-filtered query, while companyxid3 and companyxid4 act as the local
                ' folder prefix and the FTP prefix in uploadfile.
                varcompanyxid2 = Me.companyxid2.Text
                varcompanyxid3 = Me.companyxid3.Text
                varcompanyxid4 = Me.companyxid4.Text

            End If
            ' The company address, name and phone are read only when a web_companyid row exists,
            ' and a null column leaves its field unchanged.
            Dim connection As SqlConnection = New SqlConnection(strconnection)
            connection.Open()
            Dim sql As String
            Dim cmd456 As SqlCommand
            Dim reader456 As SqlDataReader

            sql = "select * from payroll_companyinfo2 where companyxid =@companyxid "
            cmd456 = New SqlCommand(sql, connection)
            cmd456.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            reader456 = cmd456.ExecuteReader
            cmd456.CommandTimeout = 0
            If reader456.Read Then
                If IsDBNull(reader456("address")) = True Then

                Else
                    varaddressb = reader456("address")
                End If

                If IsDBNull(reader456("companyx")) = True Then

                Else
                    varcompanyxb = reader456("companyx")
                End If
                If IsDBNull(reader456("phone")) = True Then

                Else
                    varphoneb = reader456("phone")
                End If

            End If
            connection.Close()

        End If
        connectionB.Dispose()

        Dim companycatB As SqlConnection = New SqlConnection(strconnection)
        companycatB.Open()
        Dim sqlqB As String
        Dim cmdc As SqlCommand
        Dim readerc As SqlDataReader

        ' companyxgroup is loaded even when no company id was found, and user_name_LostFocus
        ' writes it back into its settings row.
        sqlqB = "select * from account_usersettings where location ='web_companygroup' "
        cmdc = New SqlCommand(sqlqB, companycatB)
        readerc = cmdc.ExecuteReader
        cmdc.CommandTimeout = 0
        If readerc.Read Then 'show record....................
            If IsDBNull(readerc("homepage")) = True Then

            Else
                companyxgroup = readerc("homepage")

            End If
        End If
        companycatB.Dispose()

        Dim pd As New PrintDocument()

        ' Every step after this check depends on a printer being installed.
        If PrinterSettings.InstalledPrinters.Count = 0 Then
            MsgBox("No printer installed")
        Else

            ' This box is checked each time a printer exists, without reading any setting.
            Me.btn_bulk_download_inventory.Checked = True

            Dim connection20 As SqlConnection = New SqlConnection(strconnection)
            connection20.Open()
            Dim sql20 As String
            Dim cmd20 As SqlCommand
            Dim reader20 As SqlDataReader

            ' Each of the following blocks maps one settings row to one check box in the same way.
            ' If the row exists with a non-null homepage, the box is checked; if the row exists
            ' with a null homepage, it is unchecked; if there is no row, the box keeps its
            ' designer state. For example, a check_change_price row whose homepage is null clears
            ' chprice.
            sql20 = "select * from account_usersettings where location ='" & "check_change_price" & "' "
            cmd20 = New SqlCommand(sql20, connection20)
            reader20 = cmd20.ExecuteReader
            cmd20.CommandTimeout = 0
            If reader20.Read Then 'show record....................

                If IsDBNull(reader20("homepage")) = True Then
                    Me.chprice.Checked = False
                Else
                    Me.chprice.Checked = True
                End If

            End If
            connection20.Dispose()


            Dim connection20b As SqlConnection = New SqlConnection(strconnection)
            connection20b.Open()
            Dim sql20b As String
            Dim cmd20b As SqlCommand
            Dim reader20b As SqlDataReader

            sql20b = "select * from account_usersettings where location ='" & "check_change_price2" & "' "
            cmd20b = New SqlCommand(sql20b, connection20b)
            reader20b = cmd20b.ExecuteReader
            cmd20b.CommandTimeout = 0
            If reader20b.Read Then 'show record....................

                If IsDBNull(reader20b("homepage")) = True Then
                    Me.chprice2.Checked = False
                Else
                    Me.chprice2.Checked = True
                End If

            End If
            connection20b.Dispose()

            Dim connection31 As SqlConnection = New SqlConnection(strconnection)
            connection31.Open()
            Dim sql31 As String
            Dim cmd31 As SqlCommand
            Dim reader31 As SqlDataReader

            sql31 = "select * from account_usersettings where location ='" & "check_low_stock" & "' "
            cmd31 = New SqlCommand(sql31, connection31)
            reader31 = cmd31.ExecuteReader
            cmd31.CommandTimeout = 0
            If reader31.Read Then 'show record....................

                If IsDBNull(reader31("homepage")) = True Then
                    Me.check_low_stock.Checked = False
                Else
                    Me.check_low_stock.Checked = True
                End If

            End If
            connection31.Dispose()


            Dim connection32 As SqlConnection = New SqlConnection(strconnection)
            connection32.Open()
            Dim sql32 As String
            Dim cmd32 As SqlCommand
            Dim reader32 As SqlDataReader

            ' The flag for upload_company_info is stored under a location name identical to the
            ' control name.
            sql32 = "select * from account_usersettings where location ='" & "upload_company_info" & "' "
            cmd32 = New SqlCommand(sql32, connection32)
            reader32 = cmd32.ExecuteReader
            cmd32.CommandTimeout = 0
            If reader32.Read Then 'show record....................

                If IsDBNull(reader32("homepage")) = True Then
                    Me.upload_company_info.Checked = False
                Else
                    Me.upload_company_info.Checked = True
                End If

            End If
            connection32.Close()

            Dim connection33 As SqlConnection = New SqlConnection(strconnection)
            connection33.Open()
            Dim sql33 As String
            Dim cmd33 As SqlCommand
            Dim reader33 As SqlDataReader

            sql33 = "select * from account_usersettings where location ='" & "reverse_sales" & "' "
            cmd33 = New SqlCommand(sql33, connection33)
            reader33 = cmd33.ExecuteReader
            cmd33.CommandTimeout = 0
            If reader33.Read Then 'show record....................

                If IsDBNull(reader33("homepage")) = True Then
                    Me.reverse_sales.Checked = False
                Else
                    Me.reverse_sales.Checked = True
                End If

            End If
            connection33.Close()

            Dim connection34 As SqlConnection = New SqlConnection(strconnection)
            connection34.Open()
            Dim sql34 As String
            Dim cmd34 As SqlCommand
            Dim reader34 As SqlDataReader

            sql34 = "select * from account_usersettings where location ='" & "reversed_transaction_chk" & "' "
            cmd34 = New SqlCommand(sql34, connection34)
            reader34 = cmd34.ExecuteReader
            cmd34.CommandTimeout = 0
            If reader34.Read Then 'show record....................

                If IsDBNull(reader34("homepage")) = True Then
                    Me.reversed_transaction_chk.Checked = False
                Else
                    Me.reversed_transaction_chk.Checked = True
                End If

            End If
            connection34.Dispose()

            Dim connection35 As SqlConnection = New SqlConnection(strconnection)
            connection35.Open()
            Dim sql35 As String
            Dim cmd35 As SqlCommand
            Dim reader35 As SqlDataReader

            ' Here the location name differs from the control name: upload_all_records_check_box
            ' drives check_upload_inventory.
            sql35 = "select * from account_usersettings where location ='" & "upload_all_records_check_box" & "' "
            cmd35 = New SqlCommand(sql35, connection35)
            reader35 = cmd35.ExecuteReader
            cmd35.CommandTimeout = 0
            If reader35.Read Then 'show record....................

                If IsDBNull(reader35("homepage")) = True Then
                    Me.check_upload_inventory.Checked = False
                Else
                    Me.check_upload_inventory.Checked = True
                End If

            End If
            connection35.Dispose()

            Dim connection36 As SqlConnection = New SqlConnection(strconnection)
            connection36.Open()
            Dim sql36 As String
            Dim cmd36 As SqlCommand
            Dim reader36 As SqlDataReader

            sql36 = "select * from account_usersettings where location ='" & "reverse_transaction" & "' "
            cmd36 = New SqlCommand(sql36, connection36)
            reader36 = cmd36.ExecuteReader
            cmd36.CommandTimeout = 0
            If reader36.Read Then 'show record....................

                If IsDBNull(reader36("homepage")) = True Then
                    Me.reverse_transaction.Checked = False
                Else
                    Me.reverse_transaction.Checked = True
                End If

            End If
            connection36.Dispose()

            Dim connection37 As SqlConnection = New SqlConnection(strconnection)
            connection37.Open()
            Dim sql37 As String
            Dim cmd37 As SqlCommand
            Dim reader37 As SqlDataReader

            ' Both of the download flags, stock and sales, are read from their own rows before the
            ' two upload flags that come next.
            sql37 = "select * from account_usersettings where location ='" & "check_download_stock" & "' "
            cmd37 = New SqlCommand(sql37, connection37)
            reader37 = cmd37.ExecuteReader
            cmd37.CommandTimeout = 0
            If reader37.Read Then 'show record....................

                If IsDBNull(reader37("homepage")) = True Then
                    Me.check_download_stock.Checked = False
                Else
                    Me.check_download_stock.Checked = True
                End If

            End If
            connection37.Dispose()


            Dim connection38 As SqlConnection = New SqlConnection(strconnection)
            connection38.Open()
            Dim sql38 As String
            Dim cmd38 As SqlCommand
            Dim reader38 As SqlDataReader

            sql38 = "select * from account_usersettings where location ='" & "Check_download_sales" & "' "
            cmd38 = New SqlCommand(sql38, connection38)
            reader38 = cmd38.ExecuteReader
            cmd38.CommandTimeout = 0
            If reader38.Read Then 'show record....................

                If IsDBNull(reader38("homepage")) = True Then
                    Me.Check_download_sales.Checked = False
                Else
                    Me.Check_download_sales.Checked = True
                End If

            End If
            connection38.Dispose()

            Dim connection39 As SqlConnection = New SqlConnection(strconnection)
            connection39.Open()
            Dim sql39 As String
            Dim cmd39 As SqlCommand
            Dim reader39 As SqlDataReader

            sql39 = "select * from account_usersettings where location ='" & "Check_upload_stock" & "' "
            cmd39 = New SqlCommand(sql39, connection39)
            reader39 = cmd39.ExecuteReader
            cmd39.CommandTimeout = 0
            If reader39.Read Then 'show record....................

                If IsDBNull(reader39("homepage")) = True Then
                    Me.Check_upload_stock.Checked = False
                Else
                    Me.Check_upload_stock.Checked = True
                End If

            End If
            connection39.Close()

            Dim connection40 As SqlConnection = New SqlConnection(strconnection)
            connection40.Open()
            Dim sql40 As String
            Dim cmd40 As SqlCommand
            Dim reader40 As SqlDataReader

            sql40 = "select * from account_usersettings where location ='" & "Check_upload_sales" & "' "
            cmd40 = New SqlCommand(sql40, connection40)
            reader40 = cmd40.ExecuteReader
            cmd40.CommandTimeout = 0
            If reader40.Read Then 'show record....................

                If IsDBNull(reader40("homepage")) = True Then
                    Me.Check_upload_sales.Checked = False
                Else
                    Me.Check_upload_sales.Checked = True
                End If

            End If
            connection40.Dispose()

            Dim connection2 As SqlConnection = New SqlConnection(strconnection)
            connection2.Open()
            Dim sql2 As String
            Dim cmd2 As SqlCommand
            Dim reader2 As SqlDataReader

            ' The cloud_print setting drives the PrintSavedItems box.
            sql2 = "select * from account_usersettings where location ='" & "cloud_print" & "' "
            cmd2 = New SqlCommand(sql2, connection2)
            reader2 = cmd2.ExecuteReader
            cmd2.CommandTimeout = 0
            If reader2.Read Then 'show record....................

                If IsDBNull(reader2("homepage")) = True Then
                    Me.PrintSavedItems.Checked = False
                Else
                    Me.PrintSavedItems.Checked = True
                End If

            End If
            connection2.Dispose()

            Dim connection_period As SqlConnection = New SqlConnection(strconnection)
            connection_period.Open()
            Dim sqlq_period As String
            Dim cmd_period As SqlCommand
            Dim reader_period As SqlDataReader

            ' If the company has several period rows, the last one read wins. If it has none, the
            ' four text boxes keep their current text.
            sqlq_period = "select * from accountingperiod where companyxid =@companyxid"
            cmd_period = New SqlCommand(sqlq_period, connection_period)
            cmd_period.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))


            reader_period = cmd_period.ExecuteReader

            While reader_period.Read 'show record###

                currentperiod.Text = reader_period("currentperiod")
                currentyear.Text = reader_period("currentyear")
                periodname.Text = reader_period("periodname")
                periodof.Text = reader_period("periodof")

            End While
            connection_period.Dispose()

            Dim connectiontg As SqlConnection = New SqlConnection(strconnection)
            connectiontg.Open()
            Dim sqltg As String
            Dim cmdtg As SqlCommand
            Dim readertg As SqlDataReader

            ' UCN is stored both in the ucn text box and in varucn, so other code can read it
            ' without touching the control.
            sqltg = "select * from account_usersettings where location ='" & "UCN" & "'"
            cmdtg = New SqlCommand(sqltg, connectiontg)
            readertg = cmdtg.ExecuteReader
            cmdtg.CommandTimeout = 0
            If readertg.Read Then 'show record....................

                If IsDBNull(readertg("homepage")) = True Then

                Else
                    ucn.Text = readertg("homepage")
                    varucn = ucn.Text
                End If

            End If
            connectiontg.Dispose()

            Dim connectiong As SqlConnection = New SqlConnection(strconnection)
            connectiong.Open()
            Dim sqlg As String
            Dim cmdg As SqlCommand
            Dim readerg As SqlDataReader

            ' This reads the mail sender, password and file location for the company. A null
            ' column leaves its field as it was, and with several rows the last one read wins.
            sqlg = "select * from payroll_companyinfo2 where companyxid =@companyxid"
            cmdg = New SqlCommand(sqlg, connectiong)
            cmdg.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))


            readerg = cmdg.ExecuteReader

            While readerg.Read 'show record###


                If IsDBNull(readerg("mailfrom")) = True Then

                Else
                    varmail = readerg("mailfrom")
                End If
                If IsDBNull(readerg("password")) = True Then

                Else
                    varpassword = readerg("password")
                End If

                If IsDBNull(readerg("filelocation")) = True Then

                Else
                    varfile = readerg("filelocation")
                End If

            End While
            connectiong.Close()

            ' This inner Try keeps a failed email read from ending the load. varemail gets the
            ' email of the last row read.
            Try
                Dim connection577 As SqlConnection = New SqlConnection(strconnection)
                connection577.Open()
                Dim sql577 As String
                Dim cmd577 As SqlCommand
                Dim reader577 As SqlDataReader
                sql577 = "select * from payroll_companyinfo2 where companyxid =@companyxid"
                cmd577 = New SqlCommand(sql577, connection577)
                cmd577.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                reader577 = cmd577.ExecuteReader
                While reader577.Read
                    varemail = reader577.Item("email")
                End While
                connection577.Close()
            Catch ex As Exception

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Makes strPrinterName the Windows default printer through the late-bound WScript.Network COM
    ''' object, then checks it with PrintDocument. If the name is not valid, it restores the earlier
    ''' default and returns False. If any call throws, the Catch swallows it and the function ends
    ''' with Boolean's default value, False.
    ''' </summary>
    Public Function SetDefaultPrinter(ByVal strPrinterName As String) As Boolean
        Dim objPD As New Printing.PrintDocument
        ' A new PrintDocument starts on the current default printer, so this captures the printer
        ' to restore if the new one proves invalid.
        Dim strOldPrinter As String = objPD.PrinterSettings.PrinterName
        Dim objWshNetwork As Object = CreateObject("WScript.Network")
        Try
            objWshNetwork.SetDefaultPrinter(strPrinterName)
            objPD.PrinterSettings.PrinterName = strPrinterName
            If objPD.PrinterSettings.IsValid Then
                Return True
            Else
                objWshNetwork.SetDefaultPrinter(strOldPrinter)
                Return False
            End If

        Catch
        End Try
    End Function

    ''' <summary>
    ''' Restores the window from the tray. ShowInTaskbar stays False, so the form still has no
    ''' taskbar button.
    ''' </summary>
    Private Sub notifyIcon1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles notifyIcon1.MouseDoubleClick
        Me.WindowState = FormWindowState.Normal

    End Sub


    ''' <summary>
    ''' A single click on the tray icon sends the form back to the minimized state that Form1_Load
    ''' set.
    ''' </summary>
    Private Sub notifyIcon1_Click(sender As Object, e As EventArgs) Handles notifyIcon1.Click

        Me.WindowState = FormWindowState.Minimized
    End Sub


End Class
