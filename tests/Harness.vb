Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs Form1 as the program does (its own UI thread with Application.Run), reaches the two SQL
''' stand-ins through SqlClient, waits for what the background loops write, and answers message boxes.
''' </summary>
Module Harness
    Public ReadOnly LocalDb As String = "server=" & Environment.MachineName & ";database=tellerio_accounting;uid=test;pwd=test"
    Public Const OnlineDb As String = "Data Source=sql.example;Initial Catalog=online;User ID=test;Password=test"
    Public Const Company As String = "C1"
    Public Const Terminal As String = "T1"
    Public Const MasterPassword As String = "pispdf1   "

    ''' <summary>Runs sql with the values as @p0, @p1, ... and returns the row count.</summary>
    Function Exec(db As String, sql As String, ParamArray values() As Object) As Integer
        Using connection As New SqlConnection(db), command As New SqlCommand(sql, connection)
            For i = 0 To values.Length - 1
                command.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            connection.Open()
            Return command.ExecuteNonQuery()
        End Using
    End Function

    Function Rows(db As String, sql As String, ParamArray values() As Object) As DataTable
        Dim table As New DataTable()
        Using connection As New SqlConnection(db), command As New SqlCommand(sql, connection)
            For i = 0 To values.Length - 1
                command.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(table)
            End Using
        End Using
        Return table
    End Function

    Function Scalar(db As String, sql As String, ParamArray values() As Object) As Object
        Dim table = Rows(db, sql, values)
        Return If(table.Rows.Count = 0, Nothing, table.Rows(0)(0))
    End Function

    ''' <summary>Empties every table of both databases.</summary>
    Sub ClearDatabases()
        For Each db In {LocalDb, OnlineDb}
            For Each row As DataRow In Rows(db, "select name from sqlite_master where type='table' and name not like 'sqlite%' and name <> '__procs'").Rows
                Exec(db, "delete from " & row(0).ToString)
            Next
        Next
    End Sub

    ''' <summary>A company with its settings, details and accounting period, as the shop sets it up.</summary>
    Sub SeedCompany(ParamArray optionLocations() As String)
        Exec(LocalDb, "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup) values ('C3','web_companyid',@p0,'',@p1)", Company, "G1")
        Exec(LocalDb, "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup) values ('G1','web_companygroup',@p0,'','G1')", Company)
        Exec(LocalDb, "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup) values (@p0,'UCN',@p1,'','G1')", Terminal, Company)
        Exec(LocalDb, "insert into payroll_companyinfo2 (companyxid,companyx,address,phone,mailfrom,password,email,filelocation) values (@p0,'Shop','1 Main St','555','shop@vendor.example','s3cret','owner@vendor.example','')", Company)
        Exec(LocalDb, "insert into accountingperiod (companyxid,currentperiod,currentyear,periodname,periodof) values (@p0,'12','2026','December','2026')", Company)
        For Each location In optionLocations
            Exec(LocalDb, "insert into account_usersettings (homepage,location,companyxid,companyx,companyxgroup) values (@p0,@p1,@p2,'','G1')", Terminal, location, Company)
        Next
    End Sub

    Sub WaitFor(condition As Func(Of Boolean), what As String, Optional seconds As Integer = 60)
        Dim until = DateTime.Now.AddSeconds(seconds)
        Do Until condition()
            If DateTime.Now > until Then Throw New TimeoutException("waited " & seconds & " s for " & what)
            Thread.Sleep(200)
        Loop
    End Sub

    ''' <summary>Starts Form1 on its own thread and waits until Form1_Load has run.</summary>
    Function StartForm() As Form1
        ' Each form's loops hold pool threads while they wait (bg_low_stock waits for its pass,
        ' SmtpClient for its TLS handshake), and a closed form's pass still running keeps its
        ' thread. Mono adds pool threads slowly past the minimum (the processor count), so with
        ' the forms of several tests in one process a pass could wait past a test's timeout.
        ThreadPool.SetMinThreads(32, 32)
        Dim form As Form1 = Nothing
        Dim loaded As New ManualResetEventSlim()
        Dim ui As New Thread(Sub()
                                 WindowsFormsSynchronizationContext.AutoInstall = False
                                 form = New Form1()
                                 CountPasses(form)
                                 SynchronizationContext.SetSynchronizationContext(New FormContext(form))
                                 AddHandler form.Shown, Sub() loaded.Set()
                                 ' Mono's X11 driver can throw out of the loop on a window left by an
                                 ' earlier test's thread; the loop goes on while the form is open.
                                 Do
                                     Try
                                         Application.Run(form)
                                         Exit Do
                                     Catch ex As NullReferenceException
                                     End Try
                                 Loop Until form.IsDisposed
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.IsBackground = True
        ui.Start()
        If Not loaded.Wait(TimeSpan.FromSeconds(120)) Then Throw New TimeoutException("Form1 did not load")
        Return form
    End Function

    ''' <summary>
    ''' Mono's WindowsFormsSynchronizationContext posts to one control made on the first thread that
    ''' used it, so after the first test's form the background workers' completions would go to a
    ''' finished thread. This one posts to its own form, and drops posts once that form is closed.
    ''' </summary>
    Private Class FormContext
        Inherits SynchronizationContext
        Private ReadOnly form As Form

        Sub New(form As Form)
            Me.form = form
        End Sub

        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            Try
                form.BeginInvoke(d, New Object() {state})
            Catch ex As InvalidOperationException
            End Try
        End Sub

        Public Overrides Sub Send(d As SendOrPostCallback, state As Object)
            form.Invoke(d, New Object() {state})
        End Sub

        Public Overrides Function CreateCopy() As SynchronizationContext
            Return Me
        End Function
    End Class

    Function TrayIcon(form As Form1) As NotifyIcon
        Return CType(GetType(Form1).GetProperty("notifyIcon1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), NotifyIcon)
    End Function

    Sub Ui(form As Form, action As Action)
        form.Invoke(action)
    End Sub

    ''' <summary>Background passes of the forms (DoWork entered and not yet returned).</summary>
    Private running As Integer

    ''' <summary>
    ''' Wraps each BackgroundWorker's DoWork of the form so that running counts its passes, and a
    ''' closed form's workers do nothing more.
    ''' </summary>
    Private Sub CountPasses(form As Form1)
        Dim doWork = GetType(ComponentModel.BackgroundWorker).GetField("DoWork", BindingFlags.NonPublic Or BindingFlags.Instance)
        For Each field In GetType(Form1).GetFields(BindingFlags.NonPublic Or BindingFlags.Instance)
            If field.FieldType IsNot GetType(ComponentModel.BackgroundWorker) Then Continue For
            Dim worker = field.GetValue(form)
            Dim handler = CType(doWork.GetValue(worker), ComponentModel.DoWorkEventHandler)
            If handler Is Nothing Then Continue For
            doWork.SetValue(worker, New ComponentModel.DoWorkEventHandler(
                Sub(sender, e)
                    Interlocked.Increment(running)
                    Try
                        ' A closed form starts no new pass (one pass may start another worker itself).
                        If Not form.IsDisposed Then handler(sender, e)
                    Finally
                        Interlocked.Decrement(running)
                    End Try
                End Sub))
        Next
    End Sub

    ''' <summary>
    ''' Closes the form, which ends its loops (their restarts are dropped), and waits until the passes
    ''' still running have ended, closing any message box they show, so that none of them works on
    ''' the next test's rows.
    ''' </summary>
    Sub CloseForm(form As Form)
        Try
            form.Invoke(Sub() form.Close())
        Catch ex As ObjectDisposedException
        Catch ex As InvalidOperationException
        End Try
        WaitFor(Function()
                    For Each box In MessageBoxes()
                        Try
                            box.BeginInvoke(Sub() box.Close())
                        Catch ex As InvalidOperationException
                        End Try
                    Next
                    Return Volatile.Read(running) = 0
                End Function, "the closed form's background passes to end")
    End Sub

    ''' <summary>The message boxes open now.</summary>
    Function MessageBoxes() As Form()
        Return Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToArray()
    End Function

    ''' <summary>
    ''' Waits for a message box, closes it (or clicks its button with the text answer) and returns
    ''' its text.
    ''' </summary>
    Function AnswerMessageBox(Optional seconds As Integer = 60, Optional answer As String = Nothing) As String
        Dim box As Form = Nothing
        WaitFor(Function()
                    box = MessageBoxes().FirstOrDefault()
                    Return box IsNot Nothing
                End Function, "a message box", seconds)
        Dim text = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
        If answer Is Nothing Then
            box.Invoke(Sub() box.Close())
        Else
            box.Invoke(Sub() box.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = answer).PerformClick())
        End If
        WaitFor(Function() Not Application.OpenForms.Cast(Of Form)().Contains(box), "the message box to close", 10)
        ' The code after the MsgBox call runs once the box's own loop has ended.
        Thread.Sleep(500)
        Return text
    End Function
End Module
