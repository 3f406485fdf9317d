Imports System.Drawing.Printing
Imports System.Reflection

''' <summary>P1-P4: the public calls of Form1 that the program itself never makes.</summary>
<Collection("Form1")>
Public Class PublicCallTests
    ''' <summary>
    ''' invoiceno is private, so it is read through reflection.
    ''' </summary>
    Private Shared Function InvoiceNo(form As Form1) As String
        Return CStr(GetType(Form1).GetField("invoiceno", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form))
    End Function

    <Fact>
    Sub SetDefaultPrinter_takes_a_known_queue_and_refuses_an_unknown_one()
        ' These tests build the form without StartForm, so there is no window thread, just the
        ' calls themselves.
        Using form As New Form1()
            Assert.True(form.SetDefaultPrinter("PDF"))
            Assert.False(form.SetDefaultPrinter("NoSuchPrinter"))
            ' The refused name leaves the default printer at PDF.
            Assert.Equal("PDF", New PrinterSettings().PrinterName)
        End Using
    End Sub

    <Fact>
    Sub call_server_then_TestSqlConnectionAsync_reaches_the_local_database()
        ClearDatabases()
        Dim form = StartForm()
        Try
            ' Called on the window's thread, where the awaited open comes back to show its messages.
            form.BeginInvoke(Sub()
                                 form.call_server()
                                 form.TestSqlConnectionAsync()
                             End Sub)
            Assert.Equal("successfull", AnswerMessageBox())
            ' call_server set the shared strconnection, which the test reads here.
            Assert.Contains("server=server2;", strconnection)
            Assert.Equal("close", AnswerMessageBox())
            ' A server that cannot be reached is reported in a message.
            form.BeginInvoke(Sub()
                                 ' Port 1 with a 5 s timeout fails quickly enough for the message
                                 ' to arrive within AnswerMessageBox's 60 s wait.
                                 strconnection = "server=localhost,1;database=tellerio_accounting;Connection Timeout=5"
                                 form.TestSqlConnectionAsync()
                             End Sub)
            Assert.NotEqual("successfull", AnswerMessageBox())
        Finally
            CloseForm(form)
        End Try
    End Sub

    <Fact>
    Sub randomnumber_makes_a_five_character_invoice_number()
        Using form As New Form1()
            form.randomnumber()
            Dim first = InvoiceNo(form)
            ' The number must be exactly five capital letters or digits.
            Assert.Matches("^[A-Z0-9]{5}$", first)
        End Using
    End Sub

    <Fact>
    Sub subclearing_empties_the_invoice_fields()
        Using form As New Form1()
            ' randomnumber fills invoiceno first, so clearing has a value to empty.
            form.randomnumber()
            form.amountword.Text = "ten"
            form.currentperiod.Text = "12"
            form.subclearing()
            Assert.Equal("", InvoiceNo(form))
            Assert.Equal("", form.amountword.Text)
            Assert.Equal("", form.currentperiod.Text)
        End Using
    End Sub
End Class
