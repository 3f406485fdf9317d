' Stand-in for the Crystal Reports runtime (CrystalDecisions.*), which can't be had here: only the
' members the program calls. A report reads each of its tables through the logon applied to it, and
' PrintToPrinter writes one line to standard output in place of the printed page.
Imports System.Collections.Generic
Imports System.Data.SqlClient

Namespace CrystalDecisions.Shared

    Public Class ConnectionInfo
        Public Property ServerName As String
        Public Property DatabaseName As String
        Public Property UserID As String
        Public Property Password As String
    End Class

    Public Class TableLogOnInfo
        Public Property ConnectionInfo As New ConnectionInfo
    End Class

End Namespace

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class Table
        Public ReadOnly Property Name As String
        Public ReadOnly Property LogOnInfo As New CrystalDecisions.Shared.TableLogOnInfo

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public Sub ApplyLogOnInfo(logOnInfo As CrystalDecisions.Shared.TableLogOnInfo)
            _LogOnInfo = logOnInfo
        End Sub
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New List(Of Table)
    End Class

    Public Class ReportDocument
        Public ReadOnly Property Database As New Database

        ''' <summary>
        ''' Prints nothing and ignores collated, startPageN and endPageN, unlike Crystal Reports,
        ''' which sends the chosen page range to the printer, collated as asked; nCopies only
        ''' appears in the logged line.
        ''' </summary>
        Public Sub PrintToPrinter(nCopies As Integer, collated As Boolean, startPageN As Integer, endPageN As Integer)
            For Each table As Table In Database.Tables
                Dim info = table.LogOnInfo.ConnectionInfo
                Dim rows As Integer = 0
                Using connection As New SqlConnection("server=" & info.ServerName & ";database=" & info.DatabaseName & ";uid=" & info.UserID & ";pwd=" & info.Password)
                    connection.Open()
                    Using reader = New SqlCommand("select * from " & table.Name, connection).ExecuteReader()
                        While reader.Read()
                            rows += 1
                        End While
                    End Using
                End Using
                Console.WriteLine("PrintToPrinter " & Me.GetType().Name & " copies=" & nCopies & " server=" & info.ServerName &
                                  " database=" & info.DatabaseName & " table=" & table.Name & " rows=" & rows)
            Next
        End Sub
    End Class

    Public Class ReportClass
        Inherits ReportDocument
    End Class

End Namespace
