' Checks stock levels for the current company and queues low-stock alert lines for email.
' low_stock reads inventory rows not yet emailed. For each row whose warning quantity is nonzero
' and at least its stock quantity, it marks the row done and inserts a 'Not Sent' line into the
' mailer table. extractmail then gathers the unsent mailer lines into the shared _varemailcontent
' text, which low_stock passes to sendmail when it is not empty. Each query opens its own
' connection from Class1.strconnection and filters by varcompanyxid2, while TestSqlConnectionAsync
' reports by message box whether a connection can be opened.
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Data.SqlClient


Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports iTextSharp.text.html.simpleparser
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows by message box whether a connection to Class1.strconnection opens, then closes it
    ''' again.
    ''' </summary>
    Async Function TestSqlConnectionAsync() As Task
        Dim connection As New SqlConnection(Class1.strconnection)

        Try
            ' Open runs on a thread-pool task so the UI thread is not blocked while connecting; a
            ' server that cannot be reached is reported by the Catch below.
            Await Task.Run(Sub()
                               connection.Open()
                           End Sub)

            ' A second Open is tried only when the task left the connection not open; a failure
            ' there also lands in the Catch.
            If connection.State() <> ConnectionState.Open Then connection.Open()

            If connection.State() = ConnectionState.Open Then
                MsgBox("successfull")
            Else
                MsgBox("not successfull")
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' Closing only an open connection means a failed connect shows just the error text,
            ' with no "close" message.
            If connection.State() = ConnectionState.Open Then
                connection.Close()
                MsgBox("close")
            End If
        End Try
    End Function

    ''' <summary>
    ''' Flags low-stock items, queues one mailer line per item, then mails the gathered lines;
    ''' errors go to the console and are not rethrown, so the awaiting caller always completes
    ''' normally.
    ''' </summary>
    Public Async Function low_stock() As Task
        Dim connection, connection2, connection3 As SqlConnection
        Try
            Dim command As SqlCommand
            Dim reader As SqlDataReader
            Dim sql As String

            connection = New SqlConnection(Class1.strconnection)
            connection.Open()
            ' The appended text closes the query with an empty-string literal, so rows with a
            ' null, empty or any status other than 'done' are read, and rows marked done below are
            ' skipped on later passes.
            sql = "select * from payroll_accountchart_accountid where companyxid =@companyxid and (email_status !='done' or email_status is null or email_status ='" & "')"

            command = New SqlCommand(sql, connection)
            command.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
            reader = command.ExecuteReader

            Do While reader.Read = True

                _sn = reader("sn")

                If IsDBNull(reader("inventory_qty")) Then
                    _varquantity = 0
                Else
                    _varquantity = reader("inventory_qty")
                End If

                If IsDBNull(reader("inventory_warning_qty")) Then
                    _varwarning_qty = 0
                Else
                    _varwarning_qty = reader("inventory_warning_qty")
                End If

                ' When description2 is null, _vardescription2 is cleared, so no earlier row's
                ' description is reported for this item.
                If IsDBNull(reader("description2")) Then
                    _vardescription2 = Nothing
                Else
                    _vardescription2 = reader("description2")
                End If

                ' Example: warning 5 and stock 3 is flagged, warning 5 and stock 5 is also flagged
                ' because of >=, and warning 0 is never flagged, even when stock is 0.
                If _varwarning_qty >= _varquantity And _varwarning_qty <> 0 Then

                    ' The text holds this item's line only: it is cleared after each item's insert
                    ' below and at the end of every pass.
                    _varemailcontent = _vardescription2 & "  ------    Warning Qty: " & _varwarning_qty & " ------  Inventory qty: " & _varquantity


                    connection2 = New SqlConnection(Class1.strconnection)
                    connection2.Open()
                    ' Setting email_status to 'done' keeps this item out of the select on every
                    ' later pass.
                    Dim sql2 = "update payroll_accountchart_accountid set email_status='done', email_date=@email_date where companyxid =@companyxid and sn =@sn "
                    Dim command2 As New SqlCommand(sql2, connection2)
                    command2.Parameters.AddWithValue("@email_date", CStr(Date.Now))
                    command2.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                    command2.Parameters.AddWithValue("@sn", If(_sn, ""))
                    command2.ExecuteNonQuery()
                    command2.CommandTimeout = 0
                    connection2.Dispose()


                    connection3 = New SqlConnection(Class1.strconnection)
                    connection3.Open()
                    ' Each inserted row holds this item's line only: the text is cleared after
                    ' the insert, so extractmail gathers every item once.
                    Dim sql3 = "insert into arcadia_acct_invoice3_mailer (companyxid,description2,email_status)values (@companyxid,@description2,'Not Sent')"
                    Dim command3 As New SqlCommand(sql3, connection3)
                    command3.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                    command3.Parameters.AddWithValue("@description2", If(_varemailcontent, ""))
                    Dim reader3 As SqlDataReader = command3.ExecuteReader
                    command3.CommandTimeout = 0
                    connection3.Close()
                    _varemailcontent = ""
                End If

            Loop
            connection.Close()
            ' extractmail appends to this field, so it starts from empty.
            _varemailcontent = ""

            ' The text sent covers every unsent mailer line for the company, not only the lines
            ' inserted in this pass.
            Await extractmail()
            If _varemailcontent <> "" Then
                sendmail()
            End If
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        Finally
            ' Every pass, sent or failed, leaves no text for the next one.
            _varemailcontent = ""
            ' connection2 and connection3 stay unassigned when no row was flagged.
            dispose_connections(connection, connection2, connection3)
        End Try
    End Function

    ''' <summary>
    ''' Collects the text of the company's 'Not Sent' mailer rows into _varemailcontent and marks
    ''' each collected row 'batch'.
    ''' </summary>
    Private Async Function extractmail() As Task
        Dim connection3, connection, connection2 As SqlConnection
        Try

            ' The work runs on a thread-pool task, so _varemailcontent and mail_sn are written
            ' there; the caller reads the text only after the await returns.
            Await Task.Run(Sub()
                               connection3 = New SqlConnection(Class1.strconnection)
                               connection3.Open()
                               ' Clearing printer_status first means rows marked 'batch' on an
                               ' earlier pass are picked up again while they are still 'Not Sent'.
                               Dim sql3 = "update arcadia_acct_invoice3_mailer set printer_status='' where companyxid =@companyxid  "
                               Dim command3 As New SqlCommand(sql3, connection3)
                               command3.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                               command3.ExecuteNonQuery()
                               command3.CommandTimeout = 0
                               connection3.Close()


                               connection = New SqlConnection(Class1.strconnection)
                               connection.Open()
                               Dim sql = "select * from arcadia_acct_invoice3_mailer where companyxid =@companyxid and email_status ='Not Sent' and (printer_status !='batch' or printer_status is null) "
                               Dim command As New SqlCommand(sql, connection)
                               command.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                               Dim reader As SqlDataReader = command.ExecuteReader
                               Do While reader.Read = True
                                   ' A row with a null description2 adds no text and is not marked
                                   ' 'batch'.
                                   If IsDBNull(reader("description2")) Then Continue Do
                                   mail_sn = reader("sn")
                                   ' Each line is prefixed with a line break, so rows "A" and "B"
                                   ' yield NewLine & "A" & NewLine & "B", and the text begins with
                                   ' a break.
                                   _varemailcontent = _varemailcontent & Environment.NewLine & reader("description2")

                                   connection2 = New SqlConnection(Class1.strconnection)
                                   connection2.Open()
                                   Dim sql2 = "update arcadia_acct_invoice3_mailer set printer_status ='batch' where companyxid =@companyxid and sn =@sn "
                                   Dim command2 As New SqlCommand(sql2, connection2)
                                   command2.Parameters.AddWithValue("@companyxid", If(varcompanyxid2, ""))
                                   command2.Parameters.AddWithValue("@sn", If(mail_sn, ""))
                                   command2.ExecuteNonQuery()
                                   command2.CommandTimeout = 0
                                   connection2.Close()
                               Loop
                               connection.Close()

                           End Sub)
        Catch ex As Exception
            ' The caller sends nothing from a batch that could not be read whole.
            Throw
        Finally
            dispose_connections(connection3, connection, connection2)
        End Try

    End Function

End Class
