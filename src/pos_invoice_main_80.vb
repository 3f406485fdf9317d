Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' The typed invoice report. Its one table is the staging table that the print code fills
''' before each print.
''' </summary>
Public Class pos_invoice_main_80
    Inherits ReportClass

    Public Sub New()
        Database.Tables.Add(New Table("arcadia_acct_invoice1"))
    End Sub
End Class
